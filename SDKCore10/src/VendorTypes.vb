' Keeps the QuickBooks VendorType list and a local database table in step, in both directions.
' Populate and RefreshFromQB send a query and parse each VendorTypeRet element of the XML reply
' into VendorType objects in vendorTypeList. SendResponseToDatabase then hands that list to an
' Access, SQL Server/Azure, MySQL or Oracle writer, which updates rows whose ListID already exists
' and inserts the rest. UpdateQB works the other way: it reads rows marked refresh, add or delete
' from the database, replays each one against QuickBooks and writes the outcome back to the row.
' Nearly all state lives in shared globals, including the last reply, the status code and message,
' counters, connections and the cancel flag, so each request must be followed by its attribute
' reader before any status is read.
Imports Enumerations
Imports System.Xml
Imports System.Collections.Generic
Imports System.Data


''' <summary>
''' Progress is reported only through the three events at the end of the class. Each loop, and most
''' steps between requests, checks gCancel and raises CancelEvent before returning, so a host has to
''' handle CancelEvent to know that a run stopped early.
''' </summary>
Public Class VendorTypes


    ''' <summary>
    ''' Holds the records parsed from the latest QuickBooks reply, and it is the only list the
    ''' database writers read. Populate, RefreshFromQB, RefreshRecords and AddRecords each give it a
    ''' new list before parsing, so it never mixes records from two replies.
    ''' </summary>
    Public vendorTypeList As New List(Of VendorType)
    ''' <summary>
    ''' Collects database rows waiting to be pushed to QuickBooks. UpdateQB rebuilds it on each run:
    ''' first the rows to refresh, then the rows to add, then the rows to delete. Records are
    ''' processed in that same order.
    ''' </summary>
    Public vendorTypeListToUpd As New List(Of VendorType)

#Region "constants"
    ''' <summary>
    ''' QuickBooks object name, passed to the request builders and attribute readers and used as the
    ''' table label in error records. TableNameDB is the local table name; the writers below
    ''' concatenate it straight into their SQL text.
    ''' </summary>
    Public Const TableNameQB As String = "VendorType"
    Public Const TableNameDB As String = "vendortype"
    ''' <summary>
    ''' Identifies this table to the shared request helpers, alongside TableNameQB.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.VendorType
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

#End Region


#Region "Process"

    '**********************************************************************************
    ' Populate 
    '**********************************************************************************
    Public Function Populate() As Boolean

        ' Full load: count the records in QuickBooks, query them all, parse the reply and write it
        ' to the database. Returns False on cancel, on an empty reply, on status -1, on a failed
        ' connection or on an exception. Returns True after a write, and also when QuickBooks
        ' reports no data or any other non-zero status, so True alone does not mean rows were
        ' written.
        Try
            glog.LogEntry(gInfo, "Populating VendorType Table.", gMyName)
            RaiseEvent StatusEvent("Populating VendorType Table.")
            ' gRecordSent is the numerator of the RecordEvent progress; the writers add one per
            ' record, so the host sees figures such as 3 of 12.
            gRecordSent = 0
            vendorTypeList = New List(Of VendorType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Leaves the count in gRetCount as text. The test below compares text, so only the
            ' exact string 0 skips the query; any other value goes on to the full query.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)


            ' When the count is 0, all the code inside this block is skipped and control reaches
            ' the message checks at the end of the method.
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' SendRequestToQB returns nothing itself. It leaves the raw XML reply in gResponse
                ' and any failure text in gStatusMessage, which the checks below read.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply ends the load with False before any attribute parsing is tried.
                If gResponse = "" Then
                    glog.LogEntry(gError, "VendorType: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' GetAttributes copies the status attributes of the reply into gStatusCode,
                ' gStatusSeverity and gStatusMessage. Code -1 is handled as a hard failure and 0
                ' as success; any other code falls past both blocks to the message checks further
                ' down.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "VendorType: " & gStatusMessage, gMyName)
                    Return False
                End If

                If gStatusCode = "0" Then
                    ' Called while gResponse still holds the unparsed reply, before
                    ' WalkVendorTypeQueryRs reads it.
                    TracePopulateSave(TableNameQB)

                    ' With no _Response argument the parser reads gResponse, which is the reply of
                    ' the query just sent.
                    WalkVendorTypeQueryRs(vendorTypeList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the denominator of the writers' RecordEvent progress.
                    ' gRecordSent is zeroed again so the count starts from the first record
                    ' actually written.
                    gtotalRecord = vendorTypeList.Count
                    gRecordSent = 0

                    ' The target is emptied only in delete mode, and only when gTableHasRecords is
                    ' False. With gCreateTablesFromScratch set, the table is recreated through the
                    ' database DLL; otherwise its rows are deleted. With gAppendData set to
                    ' anything else, existing rows stay and the writers decide update or insert
                    ' for each record.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        Call DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' A failed connection raises CancelEvent as well as returning False, so the
                    ' host receives the same signal as for a user cancel.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating VendorType Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Writes vendorTypeList. Failures on single records are logged inside the
                    ' writers and do not change the True returned next.
                    SendResponseToDatabase()

                    Return True
                End If

            End If

            ' Reached when the count was 0 or the status code was neither 0 nor -1. The not-found
            ' text must match exactly. It still returns True, so an empty table counts as a
            ' completed populate.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "VendorType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If

            ' Any other message is only logged as a warning, and the method still reports True.
            glog.LogEntry(gWarning, "Could not populate VendorType Table. " & gStatusMessage, gMyName)
            Return True
        Catch ex As Exception
            ' NewError records the failure against TableNameQB in addition to the log entry, and
            ' the load returns False.
            glog.LogEntry(gError, "Error Populating VendorType  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try

    End Function

    '**********************************************************************************
    ' Refresh From The QuickBooks Database 
    '**********************************************************************************


    Public Function RefreshFromQB() As Boolean

        ' Incremental refresh. It first applies QuickBooks deletions to the database, then queries
        ' the records changed since the last run and writes them through the same update-or-insert
        ' writers. Unlike Populate, it returns False when nothing changed. It also neither resets
        ' the table nor opens the database connection itself.
        Try
            glog.LogEntry(gInfo, "Refreshing VendorType Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing VendorType Table.")
            ' Counters and the record list are reset so the progress and the write cover only this
            ' refresh's reply.
            gRecordSent = 0
            vendorTypeList = New List(Of VendorType)
            RaiseEvent StatusEvent("Querying QuickBooks")


            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Must come before SendRequestToQB_RefreshOperation. Both calls write gResponse and
            ' the status globals, and the changed records are parsed from gResponse afterwards.
            ' Errors inside HandlesDeletedListFromQB are swallowed, so the refresh always
            ' continues to the change query.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty reply is a failure here as in Populate, logged with whatever gStatusMessage
            ' the send left.
            If gResponse = "" Then
                glog.LogEntry(gError, "VendorType: " & gStatusMessage, gMyName)
                Return False

            End If
            ' There is no separate -1 check, unlike Populate; any code other than 0 skips the
            ' write and falls to the message checks below.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                ' Called with the change reply still unparsed in gResponse.
                TraceRefreshSave(TableNameQB)

                WalkVendorTypeQueryRs(vendorTypeList)


                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress totals are set from the parsed list, so an empty change set reports 0
                ' of 0.
                gtotalRecord = vendorTypeList.Count
                gRecordSent = 0

                SendResponseToDatabase()
                Return True
            End If

            ' Two exact message texts mean no changes since the last run. Both are logged at info
            ' level but still return False, so the return value alone does not separate "nothing
            ' changed" from a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "VendorType table records haven't changed since the last populate or refresh ran to the database.", gMyName)

                Return False
            End If

            ' A second form of the not-found text, prefixed with the table label, gets the same
            ' treatment as the plain one.
            If gStatusMessage = "VendorType table. A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            ' Any other non-zero status is logged as an error.
            glog.LogEntry(gError, "Error Refreshing VendorType table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing VendorType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Asks QuickBooks for deleted VendorType list entries and parses them into the shared
    ''' gListDeletedRetList. Two independent settings then decide whether matching local rows are
    ''' removed by ListID and whether the deletion records themselves are stored. An exception is
    ''' logged and recorded but not rethrown, so RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        Try

            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' The deleted-list reply has its own attribute reader. Only status 0 leads to any
            ' database change; any other status leaves the table as it is.
            GetAttributesListDeleted()


            If gStatusCode = "0" Then
                ' Fills gListDeletedRetList, which both loops below read.
                WalkListDeletedRetQueryRs()


                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' flag is handed to DeleteListRecordFromDB for each record and checked after
                    ' the call. A ListDeleted log entry with the record's PrintData is written
                    ' only when flag is True at that point.
                    Dim flag As Boolean = True
                    For Each LDR As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, LDR.ListID, flag)
                        If flag = True Then
                            glog.LogEntry(gInfo, LDR.PrintData, "ListDeleted")
                        End If
                    Next
                End If

                ' Runs regardless of the delete setting. With both settings on, a row is removed
                ' from the table and its deletion record is also stored.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each LDR As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(LDR)
                    Next
                End If

            End If

        Catch ex As Exception
            ' The error is recorded under the name HandlesDeletedListFromQB, so it can be told
            ' apart from failures in the refresh query that follows.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB VendorType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try

    End Sub

    '**********************************************************************************
    ' Update To QuickBooks 
    '**********************************************************************************

    Public Function UpdateQB() As Boolean

        ' Pushes pending database changes to QuickBooks. Rows from three queries are collected
        ' into vendorTypeListToUpd and replayed one at a time according to their Operation value.
        ' A failure in one record is logged and the loop moves on, while a cancel stops the whole
        ' run with False. True means the loop finished, not that every record succeeded.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. VendorType table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. VendorType table.")
            gRecordSent = 0

            ' Each record, whether it succeeds or not, uses up one request ID; three pending rows
            ' get IDs 1, 2 and 3. Only AddRecords puts the ID into a request header.
            Dim requestID As Integer = 1

            ' Rebuilt on every run. DeleteRecords and AddRecords append one request/response pair
            ' per record, keyed by ListID.
            gResponseXmlList = New List(Of System.Tuple(Of String, String))
            gRequestXmlList = New List(Of System.Tuple(Of String, String))

            vendorTypeListToUpd = New List(Of VendorType)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' dataReaderObject is a shared field reassigned for each of the three queries. Each
            ' reader is read to the end and closed before the next query replaces it. A Nothing
            ' reader simply adds no rows.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempVendorType As New VendorType
                    ' The Operation, ListID and UserData values read in the loop below come from
                    ' this object.
                    tempVendorType.SetDataFromDB(dataReaderObject)
                    vendorTypeListToUpd.Add(tempVendorType)
                End While
                dataReaderObject.Close()
            End If
            ' Rows to add are appended after the rows to refresh, so all refreshes run first.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempVendorType As New VendorType
                    tempVendorType.SetDataFromDB(dataReaderObject)
                    vendorTypeListToUpd.Add(tempVendorType)
                End While
                dataReaderObject.Close()
            End If
            ' Delete rows come last; each is still processed only if the run has not been
            ' cancelled by then.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempVendorType As New VendorType
                    tempVendorType.SetDataFromDB(dataReaderObject)
                    vendorTypeListToUpd.Add(tempVendorType)
                End While
                dataReaderObject.Close()
            End If
            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Totals for each operation come from the shared table list entry for
            ' gCurrentTableNameDB. They serve as denominators for the RecordEvent progress raised
            ' by DeleteRecords and AddRecords.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each tempVendorType As VendorType In vendorTypeListToUpd
                Try
                    ' These globals carry the current record into the helpers. RefreshRecords
                    ' queries QuickBooks by gIDKEYUpdating, and both refresh and add copy
                    ' gUserData onto the record parsed from the reply.
                    gIDKEYUpdating = tempVendorType.ListID
                    gUserData = tempVendorType.UserData
                    ' Operation is compared case-sensitively with delete, add and refresh. Any
                    ' other value matches none of the three tests; the record is skipped but still
                    ' uses up a request ID.
                    If tempVendorType.Operation = "delete" Then
                        DeleteRecords(tempVendorType)
                    End If
                    If tempVendorType.Operation = "add" Then
                        AddRecords(tempVendorType, requestID)
                    End If
                    If tempVendorType.Operation = "refresh" Then
                        RefreshRecords(tempVendorType)
                    End If
                    requestID += 1

                Catch ex As Exception
                    ' Each helper already catches its own exceptions. This handler keeps requestID
                    ' advancing if one still escapes, so later records keep distinct IDs.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VendorType table. ListID:" & tempVendorType.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked only after a record, so the record in progress always finishes
                ' before the run stops.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Only reached when the loop completes; a cancel returns before the trace is saved.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks VendorType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try

    End Function

    '**********************************************************************************
    ' RefreshRecords 
    '**********************************************************************************

    Private Sub RefreshRecords(_tempVendorType As VendorType)
        ' Re-reads one record from QuickBooks by gIDKEYUpdating, overwrites the local row with it
        ' and marks the row Refreshed. On an Error severity or an empty reply it only logs and
        ' records the error, and the row is left unchanged.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Uses the global gIDKEYUpdating that UpdateQB set from this same record, not the
            ' parameter's ListID.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            If gStatusSeverity = "Error" Or gResponse = "" Then
                ' The not-found case adds an extra warning, but the error log and NewError below
                ' run in every failure case.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "VendorType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database VendorType Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)

            Else
                ' A fresh list makes sure only this one record is written by
                ' SendResponseToDatabase.
                vendorTypeList = New List(Of VendorType)
                ' The reply is passed explicitly. The user data of the database row is then copied
                ' onto the parsed record so the write keeps it. .First throws if the reply held no
                ' VendorTypeRet, which lands in the catch.
                WalkVendorTypeQueryRs(vendorTypeList, gResponse)
                vendorTypeList.First.UserData = gUserData
                SendResponseToDatabase()
                ' gOperationResult is assigned just before every SetOperationFieldListID call in
                ' this class.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, vendorTypeList.First.ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. VendorType table. ListID:" & _tempVendorType.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    '**********************************************************************************
    ' DeleteRecords
    '**********************************************************************************

    Private Sub DeleteRecords(_tempVendorType As VendorType)

        ' Deletes one list record in QuickBooks by ListID and, when gRefreshDatabase is set,
        ' removes the matching local row. In trial mode it returns before any request, leaving
        ' only a warning and no request/response pair for that record.
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)

                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The request text is read back from gXmlBuilder and the status globals are read
            ' afterwards, so this call must leave both in place for the lines that follow.
            DeleteListRecordFromQB(_tempVendorType.ListID, TableNameQB)

            ' The request XML and the reply are stored against the ListID whether the delete
            ' succeeded or not. Any QuickBooks error text is appended to the reply.
            gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gResponse & gResponseQBError))

            ' Only status code 0 counts as a deletion.
            If gStatusCode = "0" Then
                ' gRecordDeleted is a shared counter that this class only increments. RecordEvent
                ' reports it against the delete total read in UpdateQB.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVendorType.ListID, gMyName)
                ' Without gRefreshDatabase, the local row is not removed after a QuickBooks
                ' deletion, and a warning says so.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempVendorType.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVendorType.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: VendorType. Record: " & _tempVendorType.ListID & ". " & gStatusMessage, gMyName)
                ' On failure, the row is marked Error only when gSetOperationFieldToResult is set.
                ' NewError and the log entry are written either way.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VendorType table. ListID:" & _tempVendorType.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    '**********************************************************************************
    ' AddRecords
    '**********************************************************************************

    Private Sub AddRecords(_tempVendorType As VendorType, _requestID As Integer)

        ' Adds one database row to QuickBooks. The steps are: validate with CheckBeforeSend_AddRq;
        ' build the header, body and footer; send; then read the AddRs status. An empty string
        ' from the check means the row is valid, and any other text is the reason. On success with
        ' gRefreshDatabase set, the local row is replaced by the record QuickBooks returned.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim checkMess As String = ""
            ' The validation text is kept so it can be stored as the response for this ListID when
            ' the row is rejected.
            checkMess = _tempVendorType.CheckBeforeSend_AddRq()

            If checkMess = "" Then
                ' The header carries requestID, the record's position in the UpdateQB run.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty return from BuildXml_AddRq (which has logged and recorded the
                ' error) ends this record before the footer is built and before anything is
                ' sent, and marks the row as a failed add.
                checkMess = _tempVendorType.BuildXml_AddRq
                If checkMess <> "" Then
                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, checkMess))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                ' The footer closes the request only once the body was built without a message.
                BuildXmlTableFooterAddRq(TableNameQB)


                ' NewSendRequest sends the assembled request and returns the raw reply.
                ' GetAttributesFromAddRs then sets the status globals from the AddRs element.
                gResponse = gXmlBuilder.NewSendRequest()

                GetAttributesFromAddRs(TableNameQB)

                ' QuickBooks error text takes precedence. When gResponseQBError is set the result
                ' is Error whatever the severity says; otherwise the severity text itself becomes
                ' the result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' One request/response pair is recorded per sent add, whatever its outcome.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gResponse & gResponseQBError))


                ' gRecordAdded counts only the adds that succeeded, just before RecordEvent is
                ' raised for them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The old row is deleted by the ListID it had in the database. The record
                        ' parsed from the AddRs reply is written in its place, and the operation
                        ' field is then set using the reply's ListID rather than the old one.
                        DeleteListRecordFromDB(TableNameDB, _tempVendorType.ListID)
                        vendorTypeList = New List(Of VendorType)
                        WalkVendorTypeQueryRs(vendorTypeList, gResponse, True)
                        ' gUserData carries the database row's user data onto the new record so it
                        ' survives the replacement.
                        vendorTypeList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, vendorTypeList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        ' Without a database refresh the row keeps its old ListID, and it is
                        ' marked Added only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                        End If

                    End If

                Else
                    ' A failed send marks the row Error whatever gSetOperationFieldToResult holds,
                    ' unlike the validation-failure branch below.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: VendorType. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' Validation failure: nothing is sent to QuickBooks, and the validation text fills
                ' the response slot for this ListID.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempVendorType.ListID, checkMess))
                glog.LogEntry(gError, "VendorType table. ListID: " & _tempVendorType.ListID & ". Error . " & checkMess, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                End If
                NewError(TableNameQB, "AddRecords", checkMess, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VendorType table. ListID:" & _tempVendorType.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    '**********************************************************************************
    ' SendResponseToDatabase
    '**********************************************************************************

    Private Sub SendResponseToDatabase()

        Try
            ' Routes vendorTypeList to the writer for the configured database type, and Azure
            ' shares the SQL Server writer. Any other type writes nothing. An exception here is
            ' only logged, with no NewError entry.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending VendorType Response to database. " & ex.Message, gMyName)
        End Try

    End Sub

    '**********************************************************************************
    ' SendResponseToDatabase Access version 
    '**********************************************************************************

    Private Sub AccessPopulate()

        ' Writes each record of vendorTypeList as an UPDATE when a row with its ListID exists, and
        ' as an INSERT otherwise, taking columns only from non-empty fields. A failure on one
        ' record is logged with its SQL text and recorded, and the loop moves on. gRowsUpdated and
        ' gRowsAdded count only statements that ran.
        Dim selectSQL As String = ""
        Dim insertSQL As String = ""

        Dim sqlInsert1 As String = ""
        Dim sqlInsert2 As String = ""
        ' Declared as Object because ExecuteScalar returns the COUNT as an Object; the comparison
        ' with 0 below relies on late binding.
        Dim rowCount As Object = 0

        For Each tempVendorType As VendorType In vendorTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Progress is counted before the write, so a record that fails still advances
                ' gRecordSent.
                gRecordSent = gRecordSent + 1
                insertSQL = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' When this check is skipped, rowCount keeps its starting 0 and every record takes
                ' the INSERT branch. A Nothing ListID is looked up as an empty string.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    selectSQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(selectSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(tempVendorType.ListID, ""))
                    rowCount = commandAccess.ExecuteScalar()
                End If


                If rowCount > 0 Then

                    ' OleDb binds parameters by position, not by name. Parameters are therefore
                    ' added in exactly the order their placeholders appear in the SQL, with ListID
                    ' last to match the WHERE clause.
                    insertSQL = "UPDATE " & TableNameDB & " Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is the only fragment without a leading comma. When it is
                        ' empty, the first fragment added starts with a comma, which the Replace
                        ' below removes.
                        If tempVendorType.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the text
                            ' produced by DateTimeFromQBToDB must be readable in it. A parse failure
                            ' skips this row through the catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If


                        ' Fields left empty are not written at all, so the stored value of that
                        ' column is kept.
                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            insertSQL = insertSQL & ",Name=@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            insertSQL = insertSQL & ",FullName=@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            ' Convert.ToBoolean accepts true or false in any letter case. Other
                            ' text throws, and the record is skipped through the catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            insertSQL = insertSQL & ",IsActive=@IsActive"
                        End If


                        ' The parent reference is always written, as NULL when empty, so a record
                        ' that lost its parent in QuickBooks has it cleared here. Other empty
                        ' fields leave the row untouched.
                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_ListID=@ParentRef_ListID"

                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_FullName=@ParentRef_FullName"

                        If tempVendorType.Sublevel <> "" Then
                            ' Sublevel must parse as a whole number. For example, 2 is stored as
                            ' the integer 2, while text such as 2.0 throws and skips the record.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            insertSQL = insertSQL & ",Sublevel=@Sublevel"
                        End If

                        ' UserData is written only when the record carries some, so a refresh
                        ' without user data keeps what the row already holds.
                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty, the text starts "UPDATE vendortype Set
                        ' ,TimeModified=...", and this Replace turns it into "UPDATE vendortype
                        ' Set TimeModified=...". The SET list is never empty, because the two
                        ' parent fields are always added.
                        insertSQL = insertSQL.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            insertSQL = insertSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    ' Each command is disposed after its statement, and the shared commandAccess
                    ' field is replaced on the next record.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1

                Else 'insert

                    sqlInsert1 = ""
                    sqlInsert2 = ""
                    ' The INSERT lists only non-empty fields, so missing values take the column
                    ' default. sqlInsert1 and sqlInsert2 grow in step, so column i always pairs
                    ' with placeholder i, as positional OleDb binding requires.
                    insertSQL = "INSERT INTO " & TableNameDB & " ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is first in both lists, so its fragment carries no leading comma.
                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            sqlInsert1 = sqlInsert1 & "ListID"
                            sqlInsert2 = sqlInsert2 & "@ListID"
                        End If


                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            sqlInsert1 = sqlInsert1 & ",TimeCreated"
                            sqlInsert2 = sqlInsert2 & ",@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            sqlInsert1 = sqlInsert1 & ",TimeModified"
                            sqlInsert2 = sqlInsert2 & ",@TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            sqlInsert1 = sqlInsert1 & ",EditSequence"
                            sqlInsert2 = sqlInsert2 & ",@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            sqlInsert1 = sqlInsert1 & ",Name"
                            sqlInsert2 = sqlInsert2 & ",@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            sqlInsert1 = sqlInsert1 & ",FullName"
                            sqlInsert2 = sqlInsert2 & ",@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            sqlInsert1 = sqlInsert1 & ",IsActive"
                            sqlInsert2 = sqlInsert2 & ",@IsActive"
                        End If


                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_ListID"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_ListID"
                        End If


                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_FullName"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_FullName"
                        End If


                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            sqlInsert1 = sqlInsert1 & ",Sublevel"
                            sqlInsert2 = sqlInsert2 & ",@Sublevel"
                        End If


                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            sqlInsert1 = sqlInsert1 & ",UserData"
                            sqlInsert2 = sqlInsert2 & ",@UserData"
                        End If


                        ' Example: with ListID, Name and IsActive set, this gives "INSERT INTO
                        ' vendortype ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                        insertSQL = insertSQL & sqlInsert1 & " ) " & "VALUES ( " & sqlInsert2 & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The log includes the SQL text built so far for this record. insertSQL is cleared
                ' at the start of each iteration, so it never shows another record's statement.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & tempVendorType.ListID & ". " & insertSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
                Continue For
            End Try
        Next

    End Sub
    '**********************************************************************************
    ' SendResponseToDatabase SQL Server version 
    '**********************************************************************************

    Private Sub SQLServerPopulate()

        ' Same update-or-insert logic as AccessPopulate, run on oConnSQL through SqlClient.
        ' SqlClient binds parameters by name, so the order in which they are added does not matter
        ' here.
        Dim selectSQL As String = ""
        Dim insertSQL As String = ""

        Dim sqlInsert1 As String = ""
        Dim sqlInsert2 As String = ""
        Dim rowCount As Object = 0

        For Each tempVendorType As VendorType In vendorTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                insertSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' As in the Access writer, a skipped check leaves rowCount at 0 and the record is
                ' inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    selectSQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(selectSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(tempVendorType.ListID, ""))
                    rowCount = commandSQL.ExecuteScalar()
                End If

                If rowCount > 0 Then

                    insertSQL = "UPDATE " & TableNameDB & " Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            insertSQL = insertSQL & ",Name=@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            insertSQL = insertSQL & ",FullName=@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            insertSQL = insertSQL & ",IsActive=@IsActive"
                        End If


                        ' Parent fields are always in the SET list and are set to DBNull when
                        ' empty, which clears a parent removed in QuickBooks.
                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_ListID=@ParentRef_ListID"

                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_FullName=@ParentRef_FullName"

                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            insertSQL = insertSQL & ",Sublevel=@Sublevel"
                        End If

                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' Removes the comma left behind when TimeCreated was empty, as in the
                        ' Access writer.
                        insertSQL = insertSQL.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            insertSQL = insertSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else 'insert

                    sqlInsert1 = ""
                    sqlInsert2 = ""
                    ' Only non-empty fields are inserted; each column name and its @ placeholder
                    ' are appended together.
                    insertSQL = "INSERT INTO " & TableNameDB & " ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            sqlInsert1 = sqlInsert1 & "ListID"
                            sqlInsert2 = sqlInsert2 & "@ListID"
                        End If


                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            sqlInsert1 = sqlInsert1 & ",TimeCreated"
                            sqlInsert2 = sqlInsert2 & ",@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            sqlInsert1 = sqlInsert1 & ",TimeModified"
                            sqlInsert2 = sqlInsert2 & ",@TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            sqlInsert1 = sqlInsert1 & ",EditSequence"
                            sqlInsert2 = sqlInsert2 & ",@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            sqlInsert1 = sqlInsert1 & ",Name"
                            sqlInsert2 = sqlInsert2 & ",@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            sqlInsert1 = sqlInsert1 & ",FullName"
                            sqlInsert2 = sqlInsert2 & ",@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            sqlInsert1 = sqlInsert1 & ",IsActive"
                            sqlInsert2 = sqlInsert2 & ",@IsActive"
                        End If


                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_ListID"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_ListID"
                        End If


                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_FullName"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_FullName"
                        End If


                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            sqlInsert1 = sqlInsert1 & ",Sublevel"
                            sqlInsert2 = sqlInsert2 & ",@Sublevel"
                        End If


                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            sqlInsert1 = sqlInsert1 & ",UserData"
                            sqlInsert2 = sqlInsert2 & ",@UserData"
                        End If


                        insertSQL = insertSQL & sqlInsert1 & " ) " & "VALUES ( " & sqlInsert2 & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' A failure on one record is logged with the partial SQL and recorded, and the
                ' next record is tried.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & tempVendorType.ListID & ". " & insertSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
                Continue For
            End Try
        Next

    End Sub
    '**********************************************************************************
    ' SendResponseToDatabase MySQL version 
    '**********************************************************************************

    Private Sub MySQLServerPopulate()

        ' Same update-or-insert logic on oConnMySQL, using MySql.Data commands with @
        ' placeholders. One record's failure does not stop the others.
        Dim selectSQL As String = ""
        Dim insertSQL As String = ""

        Dim sqlInsert1 As String = ""
        Dim sqlInsert2 As String = ""
        Dim rowCount As Object = 0

        For Each tempVendorType As VendorType In vendorTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                insertSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    selectSQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(selectSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(tempVendorType.ListID, ""))
                    rowCount = commandMySQL.ExecuteScalar()
                End If

                ' The late-bound comparison works whatever numeric type the provider returns for
                ' COUNT.
                If rowCount > 0 Then

                    insertSQL = "UPDATE " & TableNameDB & " Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            insertSQL = insertSQL & ",Name=@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            insertSQL = insertSQL & ",FullName=@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            insertSQL = insertSQL & ",IsActive=@IsActive"
                        End If


                        ' As in the other writers, an empty parent reference is written as NULL so
                        ' it is cleared in the row.
                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_ListID=@ParentRef_ListID"

                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", DBNull.Value)
                        End If
                        insertSQL = insertSQL & ",ParentRef_FullName=@ParentRef_FullName"

                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            insertSQL = insertSQL & ",Sublevel=@Sublevel"
                        End If

                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' Strips the leading comma when TimeCreated was empty.
                        insertSQL = insertSQL.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            insertSQL = insertSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1

                Else 'insert

                    sqlInsert1 = ""
                    sqlInsert2 = ""
                    ' Column names and placeholders are built in step; an absent field appears in
                    ' neither.
                    insertSQL = "INSERT INTO " & TableNameDB & " ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempVendorType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempVendorType.ListID)
                            sqlInsert1 = sqlInsert1 & "ListID"
                            sqlInsert2 = sqlInsert2 & "@ListID"
                        End If


                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated))
                            sqlInsert1 = sqlInsert1 & ",TimeCreated"
                            sqlInsert2 = sqlInsert2 & ",@TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempVendorType.TimeModified))
                            sqlInsert1 = sqlInsert1 & ",TimeModified"
                            sqlInsert2 = sqlInsert2 & ",@TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempVendorType.EditSequence)
                            sqlInsert1 = sqlInsert1 & ",EditSequence"
                            sqlInsert2 = sqlInsert2 & ",@EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempVendorType.Name)
                            sqlInsert1 = sqlInsert1 & ",Name"
                            sqlInsert2 = sqlInsert2 & ",@Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", tempVendorType.FullName)
                            sqlInsert1 = sqlInsert1 & ",FullName"
                            sqlInsert2 = sqlInsert2 & ",@FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempVendorType.IsActive))
                            sqlInsert1 = sqlInsert1 & ",IsActive"
                            sqlInsert2 = sqlInsert2 & ",@IsActive"
                        End If


                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", tempVendorType.ParentRef_ListID)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_ListID"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_ListID"
                        End If


                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", tempVendorType.ParentRef_FullName)
                            sqlInsert1 = sqlInsert1 & ",ParentRef_FullName"
                            sqlInsert2 = sqlInsert2 & ",@ParentRef_FullName"
                        End If


                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(tempVendorType.Sublevel))
                            sqlInsert1 = sqlInsert1 & ",Sublevel"
                            sqlInsert2 = sqlInsert2 & ",@Sublevel"
                        End If


                        If tempVendorType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempVendorType.UserData)
                            sqlInsert1 = sqlInsert1 & ",UserData"
                            sqlInsert2 = sqlInsert2 & ",@UserData"
                        End If


                        insertSQL = insertSQL & sqlInsert1 & " ) " & "VALUES ( " & sqlInsert2 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The error is logged with the partial SQL, and the loop continues with the next
                ' record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempVendorType.ListID & ". " & insertSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                Continue For
            End Try
        Next

    End Sub
    '**********************************************************************************
    ' SendResponseToDatabase Oracle version 
    '**********************************************************************************

    Private Sub OraclePopulate()

        ' Same update-or-insert scheme for Oracle, with :name placeholders and OracleParameter
        ' objects named without the colon. IsActive and Sublevel are passed as their original text
        ' rather than converted. Empty parent fields are left out of the UPDATE instead of being
        ' set to NULL, so these columns behave differently here than in the other three writers.
        Dim selectSQL As String = ""
        Dim insertSQL As String = ""

        Dim sqlInsert1 As String = ""
        Dim sqlInsert2 As String = ""
        Dim rowCount As Object = 0

        For Each tempVendorType As VendorType In vendorTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                insertSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    selectSQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(selectSQL, oConnOracle)
                    ' ODP.NET binds by position unless BindByName is set. Parameters are therefore
                    ' added in the order their placeholders appear, with ListID last in the
                    ' UPDATE.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(tempVendorType.ListID, "")))
                    rowCount = commandOracle.ExecuteScalar()
                End If

                If rowCount > 0 Then

                    insertSQL = "UPDATE " & TableNameDB & " Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated)))
                            insertSQL = insertSQL & "TimeCreated=:TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempVendorType.TimeModified)))
                            insertSQL = insertSQL & ",TimeModified=:TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempVendorType.EditSequence))
                            insertSQL = insertSQL & ",EditSequence=:EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempVendorType.Name))
                            insertSQL = insertSQL & ",Name=:Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", tempVendorType.FullName))
                            insertSQL = insertSQL & ",FullName=:FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            ' The IsActive text goes to Oracle unconverted, and any conversion to
                            ' the column type is left to the database.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempVendorType.IsActive))
                            insertSQL = insertSQL & ",IsActive=:IsActive"
                        End If


                        ' When the parent ListID is empty this column is not touched, whereas the
                        ' other writers set it to NULL.
                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", tempVendorType.ParentRef_ListID))
                            insertSQL = insertSQL & ",ParentRef_ListID=:ParentRef_ListID"
                        End If

                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", tempVendorType.ParentRef_FullName))
                            insertSQL = insertSQL & ",ParentRef_FullName=:ParentRef_FullName"
                        End If

                        If tempVendorType.Sublevel <> "" Then
                            ' Sublevel is passed as text, unlike the Int32.Parse used by the other
                            ' writers.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", tempVendorType.Sublevel))
                            insertSQL = insertSQL & ",Sublevel=:Sublevel"
                        End If


                        If tempVendorType.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempVendorType.UserData))
                            insertSQL = insertSQL & ",UserData=:UserData"
                        End If


                        ' Removes the leading comma when TimeCreated was empty. Because the parent
                        ' fields are optional here, the SET list can start with any field.
                        insertSQL = insertSQL.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempVendorType.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempVendorType.ListID))
                            insertSQL = insertSQL & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1

                Else 'insert

                    sqlInsert1 = ""
                    sqlInsert2 = ""
                    ' Insert built the same way as the other writers, with :name placeholders in
                    ' the VALUES list.
                    insertSQL = "INSERT INTO " & TableNameDB & " ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If tempVendorType.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempVendorType.ListID))
                            sqlInsert1 = sqlInsert1 & "ListID"
                            sqlInsert2 = sqlInsert2 & ":ListID"
                        End If


                        If tempVendorType.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempVendorType.TimeCreated)))
                            sqlInsert1 = sqlInsert1 & ",TimeCreated"
                            sqlInsert2 = sqlInsert2 & ",:TimeCreated"
                        End If


                        If tempVendorType.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempVendorType.TimeModified)))
                            sqlInsert1 = sqlInsert1 & ",TimeModified"
                            sqlInsert2 = sqlInsert2 & ",:TimeModified"
                        End If


                        If tempVendorType.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempVendorType.EditSequence))
                            sqlInsert1 = sqlInsert1 & ",EditSequence"
                            sqlInsert2 = sqlInsert2 & ",:EditSequence"
                        End If


                        If tempVendorType.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempVendorType.Name))
                            sqlInsert1 = sqlInsert1 & ",Name"
                            sqlInsert2 = sqlInsert2 & ",:Name"
                        End If


                        If tempVendorType.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", tempVendorType.FullName))
                            sqlInsert1 = sqlInsert1 & ",FullName"
                            sqlInsert2 = sqlInsert2 & ",:FullName"
                        End If


                        If tempVendorType.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempVendorType.IsActive))
                            sqlInsert1 = sqlInsert1 & ",IsActive"
                            sqlInsert2 = sqlInsert2 & ",:IsActive"
                        End If


                        If tempVendorType.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", tempVendorType.ParentRef_ListID))
                            sqlInsert1 = sqlInsert1 & ",ParentRef_ListID"
                            sqlInsert2 = sqlInsert2 & ",:ParentRef_ListID"
                        End If


                        If tempVendorType.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", tempVendorType.ParentRef_FullName))
                            sqlInsert1 = sqlInsert1 & ",ParentRef_FullName"
                            sqlInsert2 = sqlInsert2 & ",:ParentRef_FullName"
                        End If


                        If tempVendorType.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", tempVendorType.Sublevel))
                            sqlInsert1 = sqlInsert1 & ",Sublevel"
                            sqlInsert2 = sqlInsert2 & ",:Sublevel"
                        End If


                        If tempVendorType.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempVendorType.UserData))
                            sqlInsert1 = sqlInsert1 & ",UserData"
                            sqlInsert2 = sqlInsert2 & ",:UserData"
                        End If


                        insertSQL = insertSQL & sqlInsert1 & " ) " & "VALUES ( " & sqlInsert2 & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The failure is logged with the partial SQL and recorded, and the next record is
                ' tried.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & tempVendorType.ListID & ". " & insertSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                Continue For
            End Try
        Next

    End Sub

#End Region

#Region "Parse"

    '**********************************************************************************
    ' WalkVendorTypeQueryRs 
    '**********************************************************************************

    Private Sub WalkVendorTypeQueryRs(_vendorTypeList As List(Of VendorType), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        ' Parses a QuickBooks reply into VendorType objects appended to the given list. The reply
        ' text comes from _Response, or from gResponse when _Response is empty. _AddRs selects
        ' whether the VendorTypeAddRs or the VendorTypeQueryRs element is looked for. When no such
        ' element exists, or gStatusCode is negative, nothing is added.
        Try
            Dim xmlDoc As New XmlDocument
            ' Clearing XmlResolver stops LoadXml from fetching external DTDs or entities
            ' referenced by the reply.
            xmlDoc.XmlResolver = Nothing
            Dim nodeList As XmlNodeList

            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            nodeList = xmlDoc.GetElementsByTagName("VendorTypeQueryRs")

            ' _AddRs is True only when called from AddRecords, whose reply wraps the new record in
            ' VendorTypeAddRs.
            If _AddRs = True Then
                nodeList = xmlDoc.GetElementsByTagName("VendorTypeAddRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("VendorTypeQueryRs")
            End If


            ' An empty match leaves the list as it was and does not raise an error.
            If nodeList.Count <= 0 Then
                Exit Sub
            Else
                ' The first matching element is kept in the shared gResponseNode.
                gResponseNode = nodeList.Item(0)

                ' gStatusCode is whatever the last attribute reader set. Text that is not a number
                ' throws, and the parse ends through the catch.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                Else
                    ' The // path searches from the document root, so it collects every
                    ' VendorTypeRet in the reply, not only those under gResponseNode.
                    Dim WorkingNodeList As XmlNodeList = gResponseNode.SelectNodes("//VendorTypeRet")
                    Dim i As Integer
                    For i = 0 To WorkingNodeList.Count - 1
                        Dim WorkingNode As XmlNode = WorkingNodeList.Item(i)
                        WalkVendorTypeRet(WorkingNode, _vendorTypeList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Class Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkVendorTypeQueryRs", ex.Message)
        End Try
    End Sub
    '**********************************************************************************
    ' WalkVendorTypeRet 
    '**********************************************************************************

    Private Sub WalkVendorTypeRet(VendorTypeRet As XmlNode, _vendorTypeList As List(Of VendorType))

        ' Maps one VendorTypeRet element to a new VendorType by its child elements. A missing
        ' child leaves that property unset, and the two time values are converted by
        ' DateTimeFromQBToDB before they are stored. UserData is not read from the reply; callers
        ' copy it from gUserData. If anything throws, the record is not added to the list.
        Try
            If VendorTypeRet Is Nothing Then Exit Sub

            Dim tempVendorType As New VendorType

            With tempVendorType

                If Not VendorTypeRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = VendorTypeRet.SelectSingleNode("./ListID").InnerText
                End If

                If Not VendorTypeRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' The converted text is what the writers later pass to Convert.ToDateTime, so
                    ' the two conversions must agree on format.
                    .TimeCreated = DateTimeFromQBToDB(VendorTypeRet.SelectSingleNode("./TimeCreated").InnerText)
                End If

                If Not VendorTypeRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(VendorTypeRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                If Not VendorTypeRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = VendorTypeRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not VendorTypeRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = VendorTypeRet.SelectSingleNode("./Name").InnerText
                End If

                If Not VendorTypeRet.SelectSingleNode("./FullName") Is Nothing Then
                    .FullName = VendorTypeRet.SelectSingleNode("./FullName").InnerText
                End If

                ' Kept as text here; the database writers convert it to Boolean, except the Oracle
                ' writer, which passes the text as is.
                If Not VendorTypeRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = VendorTypeRet.SelectSingleNode("./IsActive").InnerText
                End If

                ' The parent ListID and FullName sit under a ParentRef child and are read only
                ' when that element is present.
                If Not VendorTypeRet.SelectSingleNode("./ParentRef") Is Nothing Then
                    If Not VendorTypeRet.SelectSingleNode("./ParentRef/ListID") Is Nothing Then
                        .ParentRef_ListID = VendorTypeRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    End If

                    If Not VendorTypeRet.SelectSingleNode("./ParentRef/FullName") Is Nothing Then
                        .ParentRef_FullName = VendorTypeRet.SelectSingleNode("./ParentRef/FullName").InnerText
                    End If

                End If

                ' Kept as text; the writers parse it as an integer, except the Oracle writer.
                If Not VendorTypeRet.SelectSingleNode("./Sublevel") Is Nothing Then
                    .Sublevel = VendorTypeRet.SelectSingleNode("./Sublevel").InnerText
                End If

            End With

            ' The record is added only after every field is set, so the list never holds a
            ' half-filled record from a failed parse.
            _vendorTypeList.Add(tempVendorType)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkVendorTypeRet", ex.Message)
        End Try

    End Sub


#End Region

#Region "Events"
    ''' <summary>
    ''' Raised with the running count and the total for progress, for example (3, 12) while writing
    ''' the third of twelve records.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Carries readable step messages, raised before each request or write.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised whenever a step finds gCancel set, just before it returns, and also when Populate
    ''' cannot open the database connection. It carries no data; the method's False result, where
    ''' there is one, follows.
    ''' </summary>
    Public Event CancelEvent()
#End Region

End Class
