' Keeps a database table of QuickBooks sales tax codes in step with the company file, in both
' directions. Populate and RefreshFromQB send a query and parse each SalesTaxCodeRet in the XML
' reply into salesTaxCodeList. They then pass that list to SendResponseToDatabase, which picks an
' Access, SQL Server/Azure, MySQL or Oracle writer; the writer updates rows it finds by ListID and
' inserts the rest. UpdateQB works the other way: it loads rows marked for refresh, update, add or
' delete into salesTaxCodeListToUpd, sends one request per row, and writes the QuickBooks reply
' back into the table. Almost all state passes through shared globals: the send helpers leave the
' reply in gResponse, and the GetAttributes calls fill gStatusCode, gStatusSeverity and
' gStatusMessage, so those calls must come before anything that reads them. gCancel is polled
' between steps and raises CancelEvent, while StatusEvent and RecordEvent report progress.
Imports Enumerations

''' <summary>
''' Each method that parses or loads records first gives itself a new list, so nothing left over
''' from an earlier call on the same instance is written again.
''' </summary>
Public Class SalesTaxCodes

    ''' <summary>
    ''' Parsed records waiting to be written to the database. Every parse path replaces this list
    ''' before filling it, and all four writers iterate it, so during UpdateQB it holds only the
    ''' records from the most recent single reply.
    ''' </summary>
    Public salesTaxCodeList As New List(Of SalesTaxCode)
    ''' <summary>
    ''' Rows read from the database that UpdateQB must send to QuickBooks, kept in reading order:
    ''' refresh rows first, then update, add and delete rows.
    ''' </summary>
    Public salesTaxCodeListToUpd As New List(Of SalesTaxCode)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests, response handling and error records;
    ''' TableNameDB is the table name passed to the database helpers. The SQL text in the writers
    ''' spells salestaxcode out directly and does not read this constant.
    ''' </summary>
    Public Const TableNameQB As String = "SalesTaxCode"
    Public Const TableNameDB As String = "salestaxcode"
    Public Const EnumTableName As qbTableName = qbTableName.SalesTaxCode
    ''' <summary>
    ''' Capability flags for this table. None of them is read inside this class.
    ''' </summary>
    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True
    Public Const FullPopulate = True
    Public Const RefreshAllows = True

    ''' <summary>
    ''' StatusEvent carries a progress message, RecordEvent a count done against a total (records
    ''' sent, added, updated or deleted, depending on the caller), and CancelEvent is raised each
    ''' time a gCancel check stops work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Full load of the table. Returns False on cancel, an empty reply, status code -1, a missing
    ''' database connection or an exception. Returns True after a write pass, and also True when the
    ''' count is "0" or the status is any code other than 0 and -1; those cases are only logged as
    ''' warnings.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating SalesTaxCode Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesTaxCode Table.")
            ' The counter and the list are reset so progress reporting and the write pass start
            ' from zero for this table.
            gRecordSent = 0
            salesTaxCodeList = New List(Of SalesTaxCode)

            'Create query to send to QuickBooks.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is polled before each QuickBooks step and once more before the database
            ' work. Every stop raises CancelEvent and returns False.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Fills gRetCount with the count QuickBooks reports for this table. The string "0"
            ' skips the query and goes straight to the warning at the end of the method, which
            ' still returns True.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.SalesTaxCode)
            If gRetCount <> "0" Then
                'Query QuickBooks
                '*********************************************************************************************
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends the full query. The reply is left in gResponse and any status text in
                ' gStatusMessage, both read below.
                SendRequestToQB(TableNameQB, qbTableName.SalesTaxCode)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                '**********************************************************************************************
                'No response, Response format error
                If gResponse = "" Then
                    ' An empty gResponse means no usable reply arrived. gStatusMessage holds
                    ' whatever reason the send step recorded, and the method fails with False.
                    glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    'Gets the grand attributes retVersion, statusCode, statusSeverity, statusMessage, iteratorID, iteratorRemainingCount from response and globalize them
                    GetAttributes(TableNameQB)
                    ' -1 is the only code treated as a hard failure here. Any other nonzero code
                    ' leaves this block and reaches the warning path after it.
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName, False)
                        Return False
                    End If
                    ' Status "0" is the only code that leads to parsing and writing.
                    If gStatusCode = "0" Then
                        'Prepare to trace file
                        Call TracePopulateSave(TableNameQB, "")
                        'Store elements from xml into the DataBase object
                        WalkSalesTaxCodeQueryRs(salesTaxCodeList)

                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' gtotalRecord is the total that the writers report through RecordEvent,
                        ' so it must be set after parsing and before SendResponseToDatabase.
                        gtotalRecord = salesTaxCodeList.Count
                        gRecordSent = 0
                        ' With gAppendData "del" and gTableHasRecords False, the table is reset
                        ' before writing. It is recreated through the database DLL when tables are
                        ' built from scratch, and otherwise emptied through DeleteRecordFromDB.
                        ' When gTableHasRecords is True, neither step runs and the writers merge
                        ' rows by ListID.
                        If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If
                        ' The writers use the shared connection objects directly, so a connection
                        ' must be open before SendResponseToDatabase. If it cannot be opened,
                        ' CancelEvent is raised and the method returns False.
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating SalesTaxCode Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' SendResponseToDatabase catches its own errors, and the writers log
                        ' failed records one by one. True therefore means the write pass ran, not
                        ' that every row was stored.
                        SendResponseToDatabase()
                        Return True
                    End If
                End If
            End If
            ' Reached when the count was "0" or the status code was neither 0 nor -1. The exact
            ' QuickBooks message text decides which of the two warnings is logged. Both cases
            ' return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesTaxCode is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gWarning, "Could not populate SalesTaxCode Table. " & gStatusMessage, gMyName, False)
            End If
            Return True
        Catch ex As Exception
            ' An exception anywhere above is logged, recorded through NewError with the table
            ' name, and turns into False.
            glog.LogEntry(gError, "Error Populating SalesTaxCode Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating SalesTaxCode Table. ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental refresh. Deleted-list handling runs first, then the change query, and the parsed
    ''' records go through the same writers as Populate. Returns True only after a write pass. Every
    ''' other outcome returns False, including QuickBooks finding nothing changed, so the log entry
    ''' written at the end is what tells the no-change case apart from an error.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing SalesTaxCode Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing SalesTaxCode Table.")
            gRecordSent = 0
            salesTaxCodeList = New List(Of SalesTaxCode)

            '*********************************************************************************************
            'Create and send query  To QuickBooks. 
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted records are handled before the change query. That method catches its own
            ' exceptions, so a failure there does not stop the refresh. It overwrites the shared
            ' status globals, and GetAttributes below sets them again from the refresh reply
            ' before they are tested.
            HandlesDeletedListFromQB()
            ' Sends the refresh query for this table; the reply lands in gResponse.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesTaxCode)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty reply is a failure, and gStatusMessage carries the reason from the send
            ' step.
            If gResponse = "" Then
                glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName, False)
                Return False
            Else
                ' GetAttributes fills the status globals from the refresh reply, and code -1 fails
                ' at once.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                '*********************************************************************************************************
                If gStatusCode = "0" Then
                    'Prepare to trace file
                    TraceRefreshSave(TableNameQB)
                    'Store Elements from file into the DataBase object
                    WalkSalesTaxCodeQueryRs(salesTaxCodeList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Unlike Populate, this method opens no connection and resets no table. The
                    ' writers use whatever shared connection is current, and they update or insert
                    ' by ListID.
                    gtotalRecord = salesTaxCodeList.Count
                    gRecordSent = 0
                    SendResponseToDatabase()
                    Return True
                End If
            End If
            ' Two exact message texts, one with and one without the table prefix, count as the
            ' no-change case and are logged as information. Any other text is logged as an error.
            ' All three branches return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesTaxCode table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            Else
                If gStatusMessage = "SalesTaxCode table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing SalesTaxCode table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesTaxCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches the SalesTaxCode records deleted in QuickBooks into gListDeletedRetList and applies
    ''' them according to two independent flags. gDeleteDeletedRecordsFromDatabase removes matching
    ''' rows from this table, and gSendDeletedRecordsToDatabase stores each deletion entry. Both,
    ''' one or neither may run. Exceptions are logged and recorded, never rethrown.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.SalesTaxCode)
            GetAttributesListDeleted()
            ' Only status "0" leads to processing. Any other status leaves the database untouched
            ' and logs nothing here.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' found is declared once before the loop and passed to DeleteListRecordFromDB
                    ' with each ListID. An entry's details go to the log under "ListDeleted" only
                    ' when found is True after the call.
                    Dim found As Boolean = True
                    For Each aList In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, aList.ListID, found)
                        If found Then glog.LogEntry(gInfo, aList.PrintData(), "ListDeleted", False)
                    Next
                End If
                ' Deletion entries are stored for every item in the list, whether or not a
                ' matching row was found in the loop above.
                If gSendDeletedRecordsToDatabase Then
                    For Each aList In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(aList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB SalesTaxCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. Rows marked for refresh, update, add and
    ''' delete are read into one list in that order and handled one at a time, each dispatched on
    ''' its Operation text. A failure on one row is logged and the loop moves on; only cancellation
    ''' or an exception outside the loop returns False. Request and response XML for each handled
    ''' row is collected and saved by TraceUpdateSave at the end.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim i As Integer
        Try
            'Populate records to be updated into ListToUpd
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesTaxCode table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesTaxCode table.")
            gRecordSent = 0
            ' i is the request ID passed to the add and modify builders. It starts at 1 and
            ' advances once per row of any operation, including rows that throw, so IDs follow
            ' list position. For example, the third row in the list gets ID 3 even if the second
            ' row failed.
            i = 1
            ' The trace lists are replaced at the start of each run, so TraceUpdateSave sees only
            ' the pairs added during this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            salesTaxCodeListToUpd = New List(Of SalesTaxCode)

            '*********************************************************************************************************
            'This is where we are going to add records to send to QuickBooks
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Update to QuickBooks
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim fullListNode As SalesTaxCode
                While dataReaderObject.Read()
                    fullListNode = New SalesTaxCode
                    ' SetDataFromDB fills the new object from the current row. The loop below
                    ' reads Operation, ListID and UserData from that object.
                    fullListNode.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(fullListNode)
                End While
                dataReaderObject.Close()
            End If

            ' Rows to update are appended after the refresh rows.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim fullListNode As SalesTaxCode
                While dataReaderObject.Read()
                    fullListNode = New SalesTaxCode
                    fullListNode.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(fullListNode)
                End While
                dataReaderObject.Close()
            End If

            ' Rows to add come third in the list.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim fullListNode As SalesTaxCode
                While dataReaderObject.Read()
                    fullListNode = New SalesTaxCode
                    fullListNode.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(fullListNode)
                End While
                dataReaderObject.Close()
            End If

            ' Rows to delete come last, so within one run deletions are sent after every refresh,
            ' update and add.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim fullListNode As SalesTaxCode
                While dataReaderObject.Read()
                    fullListNode = New SalesTaxCode
                    fullListNode.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(fullListNode)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The expected counts for each operation come from the table entry for
            ' gCurrentTableNameDB, not from the rows just read. They are used only as the totals
            ' in the RecordEvent calls made by the operation methods.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _salesTaxCode In salesTaxCodeListToUpd
                Try
                    ' gIDKEYUpdating and gUserData carry the current row's ListID and UserData
                    ' into the operation methods. RefreshRecords queries by gIDKEYUpdating, and
                    ' refresh, add and modify copy gUserData onto the record parsed from the reply
                    ' so the database row keeps its UserData.
                    gIDKEYUpdating = _salesTaxCode.ListID
                    gUserData = _salesTaxCode.UserData
                    ' Operation is compared with four exact lowercase texts. A row whose Operation
                    ' matches none of them does nothing but still uses up a request ID. Only add
                    ' and modify receive i.
                    If _salesTaxCode.Operation = "delete" Then
                        DeleteRecords(_salesTaxCode)
                    End If
                    If _salesTaxCode.Operation = "add" Then
                        AddRecords(_salesTaxCode, i)
                    End If
                    If _salesTaxCode.Operation = "update" Then
                        ModRecords(_salesTaxCode, i)
                    End If
                    If _salesTaxCode.Operation = "refresh" Then
                        RefreshRecords(_salesTaxCode)
                    End If
                    i += 1
                Catch ex As Exception
                    i += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxCode table. ListID:" & _salesTaxCode.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancellation is checked after each row, so a row already sent is finished before
                ' the run stops. On cancel, TraceUpdateSave is not called and this run's collected
                ' XML pairs are not saved.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Saves the collected request and response pairs. This is reached only when the loop
            ' finishes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    '***********************************************************************************************
    Private Sub RefreshRecords(_tempSalesTaxCode As SalesTaxCode)
        ' Re-reads one record from QuickBooks by the ListID in gIDKEYUpdating, not the parameter,
        ' and writes the reply over the database row, marking its operation field "Refreshed". The
        ' parameter only supplies the ListID for the exception log entry. Failures are logged and
        ' recorded with NewError, and nothing is returned to the caller.
        Try
            'Create Query Request
            'Query the Records From QuickBooks. Based on ListID
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            ' The reply is left in gResponse, and GetAttributes reads the status globals from it
            ' before the test below.
            SendRequestToQB_ListID(TableNameQB, qbTableName.SalesTaxCode, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs both a severity other than "Error" and a non-empty reply, so a warning
            ' severity still counts as success.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                'Stores Elements from file into the SalesTaxCode object
                salesTaxCodeList = New List(Of SalesTaxCode)
                ' A fresh list receives the parsed reply, so the writers store only this record.
                ' If the reply holds no SalesTaxCodeRet, First throws and the catch below logs the
                ' failure.
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, gResponse)
                ' WalkSalesTaxCodeRet never reads UserData. The value taken from the database row
                ' is copied onto the parsed record so the writers store it.
                salesTaxCodeList.First().UserData = gUserData
                'Send records to database
                SendResponseToDatabase()
                gOperationResult = "Refreshed"
                ' gOperationResult is set just before SetOperationFieldListID is called with the
                ' ListID from the reply. Every marking in this class follows that order, so a new
                ' result value must be assigned before the call.
                SetOperationFieldListID(TableNameDB, salesTaxCodeList.First().ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
                Return
            Else
                'No Response. Response format error
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "SalesTaxCode is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                ' On every failure path here the operation field is left unchanged. The error is
                ' logged and recorded with the ListID from gIDKEYUpdating.
                glog.LogEntry(gError, "Error Refreshing database SalesTaxCode Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                Return
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one record in QuickBooks by its ListID and, on success, also from the database when
    ''' gRefreshDatabase is set. In trial mode it only logs a warning and returns, leaving the row
    ''' and its operation field as they were.
    ''' </summary>
    Private Sub DeleteRecords(_tempSalesTaxCode As SalesTaxCode)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If
            'Delete record
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            'Delete record
            DeleteListRecordFromQB(_tempSalesTaxCode.ListID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
            'If record was deleted from QB then do it in DB
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesTaxCode.ListID, gMyName, False)
                ' Without gRefreshDatabase, the database row is left as it is and only a warning
                ' is logged.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempSalesTaxCode.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesTaxCode.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesTaxCode. Record: " & _tempSalesTaxCode.ListID & ". " & gStatusMessage, gMyName, False)
                ' On failure, the operation field is set to "Error" only when
                ' gSetOperationFieldToResult is set, while NewError records the failure in every
                ' case.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one record. CheckBeforeSend_AddRq returns "" when the record can be sent, or a message
    ''' otherwise. A record that passes is sent once. gRecordAdded counts successful adds only.
    ''' </summary>
    Private Sub AddRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        ' Request and response XML are recorded for every outcome. A builder error or a rejection
        ' by QuickBooks always marks the row "Error", while a failed pre-send check marks it only
        ' when gSetOperationFieldToResult is set. A success with gRefreshDatabase replaces the
        ' database row with the record from the reply.
        Try
            'Create add rq
            ''Parse object
            'send request
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim _msg As String = ""
            _msg = _tempSalesTaxCode.CheckBeforeSend_AddRq()
            If _msg = "" Then
                ' The header must come before BuildXml_AddRq adds the record's fields, and the
                ' footer after them, so these three calls keep this order. _requestID tags the
                ' request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A builder error (logged and recorded by the builder) marks the row like a
                ' rejected add.
                _msg = _tempSalesTaxCode.BuildXml_AddRq()
                ' On a builder error, the partial request is still taken from the builder for the
                ' trace, and the builder's message stands in the response slot.
                If _msg <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, _msg))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built XML and returns the reply. GetAttributesFromAddRs
                ' then reads the status globals from it, including gResponseQBError.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult first holds "Error" or the raw severity. The branches below
                ' overwrite it before any marking, except on a success with neither
                ' gRefreshDatabase nor gSetOperationFieldToResult set, where it keeps the value
                ' set here.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
                'Stores Elements from file into the SalesTaxCode object
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gResponseQBError plays no part in this success test. Only a non-"Error"
                    ' severity and a non-empty reply count.
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The database row still carries the ListID it had before the add. It is
                        ' deleted and the record from the reply is inserted, so afterwards the row
                        ' carries the ListID QuickBooks returned, which is also the one used to
                        ' mark it "Added".
                        DeleteListRecordFromDB(TableNameDB, _tempSalesTaxCode.ListID, False)
                        salesTaxCodeList = New List(Of SalesTaxCode)
                        ' _AddRs True makes the parser look for the add response element instead
                        ' of the query response.
                        WalkSalesTaxCodeQueryRs(salesTaxCodeList, gResponse, True)
                        salesTaxCodeList.First().UserData = gUserData
                        'Send records to database
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, salesTaxCodeList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without database refresh, the row is marked "Added" only when
                        ' gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                        End If
                    End If
                    Return
                Else
                    'No Response. Response format error
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: SalesTaxCode. " & gStatusMessage, gMyName, False)
                    ' On a rejected add, the row is marked "Error" whatever
                    ' gSetOperationFieldToResult says.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If
            End If
            ' Reached only when CheckBeforeSend_AddRq returned a message. Nothing was sent, and
            ' the check's message takes the response slot in the trace.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, _msg))
            glog.LogEntry(gError, "SalesTaxCode table. ListID: " & _tempSalesTaxCode.ListID & ". Error . " & _msg, gMyName, False)
            If gSetOperationFieldToResult Then
                gOperationResult = "Error"
                SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
            End If
            NewError(TableNameQB, "AddRecords", _msg, gIDKEYUpdating)
            RaiseEvent StatusEvent("Error parsing record from database...")
            Return
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one modify request built from the database row and, on success with gRefreshDatabase
    ''' set, writes the record from the reply back to the table. The pre-send check, builder errors
    ''' and QuickBooks rejection mark the operation field the same way as in AddRecords, and success
    ''' marks it "Updated".
    ''' </summary>
    Private Sub ModRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        ' Modifies one record. The same request ID is reused on each retry. gRecordUpdated counts
        ' successful requests only.
        Try
            'Create mod rq
            'Parse object
            're try mod
            'send request
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim _msg As String = ""
            Dim _msgnotsupported As String = ""

            ' An empty _msgnotsupported lets the record be sent. Any other text skips sending and
            ' is recorded after the If block.
            _msgnotsupported = _tempSalesTaxCode.CheckBeforeSend_ModRq()

            If _msgnotsupported = "" Then
                ' Each pass rebuilds the whole request from the record, so a corrected
                ' EditSequence is used on the next send. The loop ends on the first reply whose
                ' status code is not "3200".
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A builder error (logged and recorded by the builder) marks the row like a
                    ' rejected modify.
                    _msg = _tempSalesTaxCode.BuildXml_ModRq()
                    If _msg <> "" Then
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, _msg))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' For status "3200", the reply is parsed as a modify response and the first
                    ' record's EditSequence is copied onto the record before the next attempt. The
                    ' parse goes ahead because "3200" passes the non-negative status test in
                    ' WalkSalesTaxCodeQueryRs.
                    If gStatusCode = "3200" Then
                        Dim tempSalesTaxCodeList As New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(tempSalesTaxCodeList, gResponse, , True)
                        _tempSalesTaxCode.EditSequence = tempSalesTaxCodeList.First().EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' As in AddRecords, gOperationResult first holds "Error" or the severity of the
                ' reply that ended the loop.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
                'Stores Elements from file into the SalesTaxCode object
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Only the reply that ended the loop is judged and traced. The "3200" replies
                    ' before it are not added to the trace lists.
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    ' Unlike the add path, no row is deleted first. The writers decide between
                    ' update and insert by the ListID of the parsed reply.
                    If gRefreshDatabase Then
                        salesTaxCodeList = New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(salesTaxCodeList, gResponse, , True)
                        ' As in refresh and add, gUserData replaces the UserData of the parsed
                        ' record, which WalkSalesTaxCodeRet never fills.
                        salesTaxCodeList.First().UserData = gUserData
                        'Send records to database
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, salesTaxCodeList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                        End If
                    End If
                    Return
                Else
                    'No Response. Response format error
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesTaxCode. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Return
                End If
            End If
            ' Reached only when the pre-send check failed, so nothing was sent to QuickBooks.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, _msgnotsupported))
            glog.LogEntry(gError, "SalesTaxCode table. ListID: " & _tempSalesTaxCode.ListID & ". Error . " & _msgnotsupported, gMyName, False)
            If gSetOperationFieldToResult Then
                gOperationResult = "Error"
                SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
            End If
            NewError(TableNameQB, "ModRecords", _msgnotsupported, gIDKEYUpdating)
            RaiseEvent StatusEvent("Error parsing record from database...")
            Return
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Routes the write by gDatabaseSchema.DbType. SQLServer and Azure share SQLServerPopulate,
    ''' and any other type writes nothing. Exceptions here are only logged, not passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                    Exit Select
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                    Exit Select
                Case DatabaseType.Azure
                    SQLServerPopulate()
                    Exit Select
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                    Exit Select
                Case DatabaseType.Oracle
                    OraclePopulate()
                    Exit Select
                Case Else
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesTaxCode Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every record in salesTaxCodeList to the Access table through the shared oConnAccess
    ''' connection: an existing ListID is updated and anything else is inserted. Each record has its
    ''' own Try, so a failed record is logged with its SQL text and recorded, and the next record is
    ''' tried. Cancel ends the pass at the next record boundary.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sqlCommandCount As String = ""
        Dim sqlCommand As String = ""
        Dim sqlCommandField As String = ""
        Dim sqlCommandValue As String = ""
        ' rowCount holds the Object returned by ExecuteScalar and is compared with 0 below. It
        ' starts at 0 for the pass.
        Dim rowCount As Object = 0
        For Each taxCode In salesTaxCodeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent counts records attempted, including ones that fail below, and is
                ' reported against gtotalRecord.
                gRecordSent += 1
                sqlCommand = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check if already in table
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The three flags do not change during the pass, so either every record is
                    ' counted or none is. When none is, rowCount stays 0 and every record goes to
                    ' the insert branch.
                    sqlCommandCount = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(sqlCommandCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", taxCode.ListID)
                    rowCount = commandAccess.ExecuteScalar()
                End If
                ' A count above zero means a row with this ListID exists, so it is updated;
                ' otherwise a new row is inserted.
                If rowCount > 0 Then
                    'Update Database
                    sqlCommand = "UPDATE salestaxcode Set "
                    ' The SET list is built alongside the parameter list. OleDb binds Access
                    ' parameters by position, so the Add order must match the placeholder order,
                    ' with @ListID added last for the WHERE clause.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated, TimeModified, EditSequence, Name, IsActive, IsTaxable and
                        ' UserData are set only when non-empty, so an empty value leaves the
                        ' stored column unchanged. Desc and the two reference pairs are always
                        ' set, with DBNull when empty, so an empty value clears those columns.
                        If taxCode.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture. A value
                            ' it cannot read throws and fails only this record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommand = sqlCommand & "TimeCreated=@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommand = sqlCommand & ",TimeModified=@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommand = sqlCommand & ",EditSequence=@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommand = sqlCommand & ",Name=@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" text in any letter case.
                            ' Any other text throws and the record is logged as failed.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommand = sqlCommand & ",IsActive=@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommand = sqlCommand & ",IsTaxable=@IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            ' The bracketed [Desc] column is bound through the parameter name
                            ' @FooDesc. The brackets let Access accept Desc, which is also an SQL
                            ' keyword, as a column name.
                            .Parameters.AddWithValue("@FooDesc", taxCode.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",[Desc]=@FooDesc"
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommand = sqlCommand & ",UserData=@UserData"
                        End If
                        ' Every clause after the first starts with a comma, so when TimeCreated is
                        ' empty the text begins "Set ,". Example: "UPDATE salestaxcode Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE salestaxcode Set
                        ' TimeModified=@TimeModified,...". Because [Desc] is always present, the
                        ' SET list is never empty.
                        sqlCommand = sqlCommand.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                        ' @ListID is added after all the SET parameters, matching its place at the
                        ' end of the statement.
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommand = sqlCommand & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    ' gRowsUpdated counts the statement as executed. The number of rows it touched
                    ' is not read.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    'Insert on DataBase 
                    sqlCommandField = ""
                    ' Columns and placeholders are collected in two parallel strings in the same
                    ' order as the parameters. Only non-empty values are inserted, so omitted
                    ' columns take whatever the table supplies for them.
                    sqlCommandValue = ""
                    sqlCommand = "INSERT INTO salestaxcode ( "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the first column and carries no leading comma. Each later
                        ' column adds its own comma before it.
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommandField = sqlCommandField & "ListID"
                            sqlCommandValue = sqlCommandValue & "@ListID"
                        End If
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommandField = sqlCommandField & ",TimeCreated"
                            sqlCommandValue = sqlCommandValue & ",@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommandField = sqlCommandField & ",TimeModified"
                            sqlCommandValue = sqlCommandValue & ",@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommandField = sqlCommandField & ",EditSequence"
                            sqlCommandValue = sqlCommandValue & ",@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommandField = sqlCommandField & ",Name"
                            sqlCommandValue = sqlCommandValue & ",@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommandField = sqlCommandField & ",IsActive"
                            sqlCommandValue = sqlCommandValue & ",@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommandField = sqlCommandField & ",IsTaxable"
                            sqlCommandValue = sqlCommandValue & ",@IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", taxCode.Desc)
                            sqlCommandField = sqlCommandField & ",[Desc]"
                            sqlCommandValue = sqlCommandValue & ",@FooDesc"
                        End If
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_ListID"
                        End If
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_FullName"
                        End If
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_ListID"
                        End If
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_FullName"
                        End If
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommandField = sqlCommandField & ",UserData"
                            sqlCommandValue = sqlCommandValue & ",@UserData"
                        End If
                        ' Example: a record with only ListID, Name and IsActive yields "INSERT
                        ' INTO salestaxcode ( ListID,Name,IsActive ) VALUES (
                        ' @ListID,@Name,@IsActive )".
                        sqlCommand = sqlCommand & sqlCommandField & " ) VALUES ( " & sqlCommandValue & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log line includes the SQL text built so far, which is empty if the failure
                ' came before the statement was built, for example in the count query.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & taxCode.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    Private Sub SQLServerPopulate()
        Dim sqlCommandCount As String = ""
        Dim sqlCommand As String = ""
        Dim sqlCommandField As String = ""
        Dim sqlCommandValue As String = ""
        Dim rowCount As Object = 0
        For Each taxCode In salesTaxCodeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlCommand = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check if already in table
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sqlCommandCount = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sqlCommandCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", taxCode.ListID)
                    ' ExecuteScalar returns the COUNT as an Object, which is compared with 0
                    ' below. The count query runs only under the same three flags as in the Access
                    ' writer.
                    rowCount = commandSQL.ExecuteScalar()
                End If
                ' Existing ListID leads to update and anything else to insert, with the same
                ' per-column rules as the Access writer.
                If rowCount > 0 Then
                    'Update Database
                    sqlCommand = "UPDATE salestaxcode Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommand = sqlCommand & "TimeCreated=@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommand = sqlCommand & ",TimeModified=@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommand = sqlCommand & ",EditSequence=@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommand = sqlCommand & ",Name=@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommand = sqlCommand & ",IsActive=@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommand = sqlCommand & ",IsTaxable=@IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", taxCode.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",[Desc]=@FooDesc"
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommand = sqlCommand & ",UserData=@UserData"
                        End If
                        ' Removes the comma left after "Set" when TimeCreated was empty, exactly
                        ' as in the Access writer.
                        sqlCommand = sqlCommand.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommand = sqlCommand & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'Insert on DataBase 
                    sqlCommandField = ""
                    sqlCommandValue = ""
                    sqlCommand = "INSERT INTO salestaxcode ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommandField = sqlCommandField & "ListID"
                            sqlCommandValue = sqlCommandValue & "@ListID"
                        End If
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommandField = sqlCommandField & ",TimeCreated"
                            sqlCommandValue = sqlCommandValue & ",@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommandField = sqlCommandField & ",TimeModified"
                            sqlCommandValue = sqlCommandValue & ",@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommandField = sqlCommandField & ",EditSequence"
                            sqlCommandValue = sqlCommandValue & ",@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommandField = sqlCommandField & ",Name"
                            sqlCommandValue = sqlCommandValue & ",@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommandField = sqlCommandField & ",IsActive"
                            sqlCommandValue = sqlCommandValue & ",@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommandField = sqlCommandField & ",IsTaxable"
                            sqlCommandValue = sqlCommandValue & ",@IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", taxCode.Desc)
                            sqlCommandField = sqlCommandField & ",[Desc]"
                            sqlCommandValue = sqlCommandValue & ",@FooDesc"
                        End If
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_ListID"
                        End If
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_FullName"
                        End If
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_ListID"
                        End If
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_FullName"
                        End If
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommandField = sqlCommandField & ",UserData"
                            sqlCommandValue = sqlCommandValue & ",@UserData"
                        End If
                        ' The insert text follows the same ListID-first layout as the Access
                        ' writer, with only non-empty columns listed.
                        sqlCommand = sqlCommand & sqlCommandField & " ) VALUES ( " & sqlCommandValue & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' A failed record is logged with its ListID and SQL text and recorded through
                ' NewError, and the loop moves on to the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & taxCode.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    Private Sub MySQLServerPopulate()
        Dim sqlCommandCount As String = ""
        Dim sqlCommand As String = ""
        Dim sqlCommandField As String = ""
        Dim sqlCommandValue As String = ""
        Dim rowCount As Object = 0
        For Each taxCode In salesTaxCodeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlCommand = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check if already in table
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sqlCommandCount = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlCommandCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", taxCode.ListID)
                    rowCount = commandMySQL.ExecuteScalar()
                End If
                If rowCount > 0 Then
                    'Update Database
                    sqlCommand = "UPDATE salestaxcode Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommand = sqlCommand & "TimeCreated=@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommand = sqlCommand & ",TimeModified=@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommand = sqlCommand & ",EditSequence=@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommand = sqlCommand & ",Name=@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommand = sqlCommand & ",IsActive=@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommand = sqlCommand & ",IsTaxable=@IsTaxable"
                        End If
                        ' Description is always set, to DBNull when empty, so in an update an
                        ' empty Desc clears the column, as with [Desc] in the other writers.
                        If taxCode.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", taxCode.Desc)
                        Else
                            .Parameters.AddWithValue("@Description", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",Description=@Description"
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", DBNull.Value)
                        End If
                        sqlCommand = sqlCommand & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommand = sqlCommand & ",UserData=@UserData"
                        End If
                        ' Drops the leading comma when TimeCreated was empty, as in the other
                        ' writers.
                        sqlCommand = sqlCommand.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommand = sqlCommand & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'Insert on DataBase 
                    sqlCommandField = ""
                    sqlCommandValue = ""
                    sqlCommand = "INSERT INTO salestaxcode ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If taxCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", taxCode.ListID)
                            sqlCommandField = sqlCommandField & "ListID"
                            sqlCommandValue = sqlCommandValue & "@ListID"
                        End If
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(taxCode.TimeCreated))
                            sqlCommandField = sqlCommandField & ",TimeCreated"
                            sqlCommandValue = sqlCommandValue & ",@TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(taxCode.TimeModified))
                            sqlCommandField = sqlCommandField & ",TimeModified"
                            sqlCommandValue = sqlCommandValue & ",@TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", taxCode.EditSequence)
                            sqlCommandField = sqlCommandField & ",EditSequence"
                            sqlCommandValue = sqlCommandValue & ",@EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", taxCode.Name)
                            sqlCommandField = sqlCommandField & ",Name"
                            sqlCommandValue = sqlCommandValue & ",@Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(taxCode.IsActive))
                            sqlCommandField = sqlCommandField & ",IsActive"
                            sqlCommandValue = sqlCommandValue & ",@IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(taxCode.IsTaxable))
                            sqlCommandField = sqlCommandField & ",IsTaxable"
                            sqlCommandValue = sqlCommandValue & ",@IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", taxCode.Desc)
                            sqlCommandField = sqlCommandField & ",Description"
                            sqlCommandValue = sqlCommandValue & ",@Description"
                        End If
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_ListID"
                        End If
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemPurchaseTaxRef_FullName"
                        End If
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_ListID"
                        End If
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName)
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",@ItemSalesTaxRef_FullName"
                        End If
                        If taxCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", taxCode.UserData)
                            sqlCommandField = sqlCommandField & ",UserData"
                            sqlCommandValue = sqlCommandValue & ",@UserData"
                        End If
                        sqlCommand = sqlCommand & sqlCommandField & " ) VALUES ( " & sqlCommandValue & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & taxCode.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle writer on oConnOracle with :name placeholders. IsActive and IsTaxable are bound as
    ''' their raw text instead of being converted to Boolean. In the update, Description and the
    ''' reference columns are set only when non-empty, so empty values leave them unchanged instead
    ''' of clearing them.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sqlCommandCount As String = ""
        Dim sqlCommand As String = ""
        Dim sqlCommandField As String = ""
        Dim sqlCommandValue As String = ""
        Dim rowCount As Object = 0
        For Each taxCode In salesTaxCodeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlCommand = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check if already in table
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The placeholder is written :ListID, while the parameter is named ListID
                    ' without the colon.
                    sqlCommandCount = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlCommandCount, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", taxCode.ListID))
                    rowCount = commandOracle.ExecuteScalar()
                End If
                If rowCount > 0 Then
                    'Update Database
                    sqlCommand = "UPDATE salestaxcode Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    ' Oracle commands bind by position unless BindByName is set. The Add calls
                    ' must follow the placeholder order in the statement, and ListID comes last.
                    With commandOracle
                        .Parameters.Clear()
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(taxCode.TimeCreated)))
                            sqlCommand = sqlCommand & "TimeCreated=:TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(taxCode.TimeModified)))
                            sqlCommand = sqlCommand & ",TimeModified=:TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", taxCode.EditSequence))
                            sqlCommand = sqlCommand & ",EditSequence=:EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", taxCode.Name))
                            sqlCommand = sqlCommand & ",Name=:Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            ' IsActive and IsTaxable go to Oracle as the text taken from the
                            ' reply, with no Convert.ToBoolean step.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", taxCode.IsActive))
                            sqlCommand = sqlCommand & ",IsActive=:IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxable", taxCode.IsTaxable))
                            sqlCommand = sqlCommand & ",IsTaxable=:IsTaxable"
                        End If
                        ' Description is added only when non-empty, so the parameter list grows
                        ' and shrinks together with the SET list.
                        If taxCode.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", taxCode.Desc))
                            sqlCommand = sqlCommand & ",Description=:Description"
                        End If
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID))
                            sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_ListID=:ItemPurchaseTaxRef_ListID"
                        End If
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName))
                            sqlCommand = sqlCommand & ",ItemPurchaseTaxRef_FullName=:ItemPurchaseTaxRef_FullName"
                        End If
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID))
                            sqlCommand = sqlCommand & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName))
                            sqlCommand = sqlCommand & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If taxCode.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", taxCode.UserData))
                            sqlCommand = sqlCommand & ",UserData=:UserData"
                        End If
                        sqlCommand = sqlCommand.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                        If taxCode.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", taxCode.ListID))
                            sqlCommand = sqlCommand & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    'Insert on DataBase 
                    sqlCommandField = ""
                    sqlCommandValue = ""
                    sqlCommand = "INSERT INTO salestaxcode ( "

                    ' Insert parameters are added in column order, which is also their placeholder
                    ' order in the VALUES list.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If taxCode.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", taxCode.ListID))
                            sqlCommandField = sqlCommandField & "ListID"
                            sqlCommandValue = sqlCommandValue & ":ListID"
                        End If
                        If taxCode.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(taxCode.TimeCreated)))
                            sqlCommandField = sqlCommandField & ",TimeCreated"
                            sqlCommandValue = sqlCommandValue & ",:TimeCreated"
                        End If
                        If taxCode.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(taxCode.TimeModified)))
                            sqlCommandField = sqlCommandField & ",TimeModified"
                            sqlCommandValue = sqlCommandValue & ",:TimeModified"
                        End If
                        If taxCode.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", taxCode.EditSequence))
                            sqlCommandField = sqlCommandField & ",EditSequence"
                            sqlCommandValue = sqlCommandValue & ",:EditSequence"
                        End If
                        If taxCode.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", taxCode.Name))
                            sqlCommandField = sqlCommandField & ",Name"
                            sqlCommandValue = sqlCommandValue & ",:Name"
                        End If
                        If taxCode.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", taxCode.IsActive))
                            sqlCommandField = sqlCommandField & ",IsActive"
                            sqlCommandValue = sqlCommandValue & ",:IsActive"
                        End If
                        If taxCode.IsTaxable <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxable", taxCode.IsTaxable))
                            sqlCommandField = sqlCommandField & ",IsTaxable"
                            sqlCommandValue = sqlCommandValue & ",:IsTaxable"
                        End If
                        If taxCode.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", taxCode.Desc))
                            sqlCommandField = sqlCommandField & ",Description"
                            sqlCommandValue = sqlCommandValue & ",:Description"
                        End If
                        If taxCode.ItemPurchaseTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemPurchaseTaxRef_ListID", taxCode.ItemPurchaseTaxRef_ListID))
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",:ItemPurchaseTaxRef_ListID"
                        End If
                        If taxCode.ItemPurchaseTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemPurchaseTaxRef_FullName", taxCode.ItemPurchaseTaxRef_FullName))
                            sqlCommandField = sqlCommandField & ",ItemPurchaseTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",:ItemPurchaseTaxRef_FullName"
                        End If
                        If taxCode.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", taxCode.ItemSalesTaxRef_ListID))
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_ListID"
                            sqlCommandValue = sqlCommandValue & ",:ItemSalesTaxRef_ListID"
                        End If
                        If taxCode.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", taxCode.ItemSalesTaxRef_FullName))
                            sqlCommandField = sqlCommandField & ",ItemSalesTaxRef_FullName"
                            sqlCommandValue = sqlCommandValue & ",:ItemSalesTaxRef_FullName"
                        End If
                        If taxCode.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", taxCode.UserData))
                            sqlCommandField = sqlCommandField & ",UserData"
                            sqlCommandValue = sqlCommandValue & ",:UserData"
                        End If
                        ' The statement takes the same ListID-first shape as in the other writers,
                        ' with :name placeholders.
                        sqlCommand = sqlCommand & sqlCommandField & " ) VALUES ( " & sqlCommandValue & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlCommand
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & taxCode.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub

    '********************************************************************************************************************************
    Private Sub WalkSalesTaxCodeQueryRs(_SalesTaxCodeList As List(Of SalesTaxCode), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Parses an XML reply into SalesTaxCode objects appended to the given list. The reply is
        ' _Response when given and gResponse otherwise. _AddRs and _ModRs choose which response
        ' element to look for, and _AddRs wins if both are True. Parse errors are logged and
        ' recorded, never rethrown, so a caller may get an empty or partial list.
        Try
            Dim docXML As New Xml.XmlDocument
            ' An empty _Response falls back to the global reply, which is how Populate and
            ' RefreshFromQB call this method.
            If _Response <> "" Then
                docXML.LoadXml(_Response)
            Else
                docXML.LoadXml(gResponse)
            End If
            Dim responseList As Xml.XmlNodeList
            Dim retList As Xml.XmlNodeList
            ' The element name must match the kind of request that produced the reply. Otherwise
            ' responseList is empty and nothing is parsed.
            If _AddRs Then
                responseList = docXML.GetElementsByTagName("SalesTaxCodeAddRs")
            Else
                If _ModRs Then
                    responseList = docXML.GetElementsByTagName("SalesTaxCodeModRs")
                Else
                    responseList = docXML.GetElementsByTagName("SalesTaxCodeQueryRs")
                End If
            End If
            '*********************************************************************************************************
            'Only one response segment because query should only return one response segment
            If responseList.Count > 0 Then
                ' Only the first matching response element is used, and it is kept in
                ' gResponseNode. Parsing then goes ahead only when the global gStatusCode, set by
                ' the last GetAttributes call, is zero or positive; a non-numeric code throws and
                ' is logged.
                gResponseNode = responseList.Item(0)
                'Test the status code. If negative then dont parse
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'Get a list of the 'SalesTaxCodeRet' elements
                    retList = gResponseNode.SelectNodes("//SalesTaxCodeRet")
                    ' The XPath begins with //, so the search starts at the document root instead
                    ' of below gResponseNode and collects every SalesTaxCodeRet in the reply.
                    For i As Integer = 0 To retList.Count - 1
                        'Select each node one at a time
                        Dim retNode As Xml.XmlNode = retList.Item(i)
                        ' Records are appended in document order. Callers that read First get the
                        ' first SalesTaxCodeRet in the reply.
                        WalkSalesTaxCodeRet(retNode, _SalesTaxCodeList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing SalesTaxCode Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesTaxCodeQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns one SalesTaxCodeRet node into a SalesTaxCode and appends it to the list. Elements are
    ''' read by relative path, and a missing element leaves the property at the value the new object
    ''' starts with. An exception on one node is logged and that node is not added; the caller goes
    ''' on with the next node.
    ''' </summary>
    Private Sub WalkSalesTaxCodeRet(ByVal SalesTaxCodeRet As Xml.XmlNode, _SalesTaxCodeList As List(Of SalesTaxCode))
        Try
            ' A Nothing node is ignored without logging.
            If SalesTaxCodeRet Is Nothing Then
                Return
            End If
            'Create new SalesTaxCode object to store elements from this record
            Dim taxCode As New SalesTaxCode
            With (taxCode)
                '*******************************************************************
                'Get values that all records should have and assign them to object
                '(Some will be blank if not returned in the qbXML response)
                '*******************************************************************
                If Not SalesTaxCodeRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = SalesTaxCodeRet.SelectSingleNode("./ListID").InnerText
                ' Times pass through DateTimeFromQBToDB here and through Convert.ToDateTime in the populate
                ' methods. DateTimeFromQBToDB output must therefore be text that Convert.ToDateTime can
                ' parse.
                If Not SalesTaxCodeRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(SalesTaxCodeRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not SalesTaxCodeRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(SalesTaxCodeRet.SelectSingleNode("./TimeModified").InnerText)
                ' The EditSequence stored here is what ModRecords copies back before a "3200"
                ' retry, and what the writers save.
                If Not SalesTaxCodeRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = SalesTaxCodeRet.SelectSingleNode("./EditSequence").InnerText
                If Not SalesTaxCodeRet.SelectSingleNode("./Name") Is Nothing Then .Name = SalesTaxCodeRet.SelectSingleNode("./Name").InnerText
                If Not SalesTaxCodeRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = SalesTaxCodeRet.SelectSingleNode("./IsActive").InnerText
                If Not SalesTaxCodeRet.SelectSingleNode("./IsTaxable") Is Nothing Then .IsTaxable = SalesTaxCodeRet.SelectSingleNode("./IsTaxable").InnerText
                ' The Desc text is stored unchanged. The writers map it to [Desc] or Description
                ' depending on the database.
                If Not SalesTaxCodeRet.SelectSingleNode("./Desc") Is Nothing Then .Desc = SalesTaxCodeRet.SelectSingleNode("./Desc").InnerText
                ' Each reference is read only when its parent element exists. ListID and FullName
                ' inside it are read independently, so a reference with only FullName fills only
                ' the _FullName property.
                If Not SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef") Is Nothing Then
                    If Not SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/ListID") Is Nothing Then .ItemPurchaseTaxRef_ListID = SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/ListID").InnerText
                    If Not SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/FullName") Is Nothing Then .ItemPurchaseTaxRef_FullName = SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/FullName").InnerText
                End If
                If Not SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
                    If Not SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then .ItemSalesTaxRef_ListID = SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If Not SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then .ItemSalesTaxRef_FullName = SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
            End With
            '*******************************************************************
            'Store object in list
            '*******************************************************************
            _SalesTaxCodeList.Add(taxCode)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesTaxCodeRet", ex.Message, "")
        End Try
    End Sub


End Class
