''' <summary>
''' Moves customer type records between QuickBooks and a relational database in both directions.
''' Populate and RefreshFromQB send a query, WalkCustomerTypeQueryRs and WalkCustomerTypeRet turn
''' each CustomerTypeRet element into a CustomerType in customerTypeList, and SendResponseToDatabase
''' passes that list to the writer for the configured database, which updates rows whose ListID
''' exists and inserts the rest. UpdateQB goes the other way: it reads rows marked refresh, add or
''' delete into customerTypeListToUpd and dispatches each to RefreshRecords, AddRecords or
''' DeleteRecords. All steps share state through globals such as gResponse, gStatusCode and gCancel,
''' so each QuickBooks request must be followed by its attribute-reading call before any status is
''' checked.
''' </summary>
Public Class CustomerTypes
    '''
    ''' Properties
    '''
    Public customerTypeList As New List(Of CustomerType)
    ''' <summary>
    ''' Queue of database rows to push to QuickBooks. UpdateQB fills it in the order refresh rows,
    ''' add rows, delete rows, and each row's Operation field picks the method that handles it.
    ''' </summary>
    Public customerTypeListToUpd As New List(Of CustomerType)
    '   AutoGenProperty
    Public Const TableNameQB As String = "CustomerType"
    ''' <summary>
    ''' Database-side name, passed to the table, delete and operation-field helpers. The SQL text in
    ''' the populate methods spells customertype out directly, so renaming the table means changing
    ''' both.
    ''' </summary>
    Public Const TableNameDB As String = "customertype"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CustomerType
    ''' <summary>
    ''' Capability flags for this table. None of them is read inside this class, and UpdateAllows is
    ''' the only one set to False.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    '   EndAutoGenProperty

    '''
    ''' Methods
    '''
    Public Function Populate() As Boolean
        ' Full load of the table from QuickBooks. It returns False only on cancel, an empty
        ' response, a failed database connection or an exception. A zero record count and a
        ' non-zero status code both end at the message check at the bottom and return True after a
        ' log entry.
        Try
            glog.LogEntry(gInfo, "Populating CustomerType Table.", gMyName)
            RaiseEvent StatusEvent("Populating CustomerType Table.")

            ' Resets the progress counter and drops any records from an earlier run, so that only
            ' this response is written.
            gRecordSent = 0
            customerTypeList = New List(Of CustomerType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is polled between the long steps rather than inside the QuickBooks
            ' calls, so a cancel takes effect at the next check.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Sets gRetCount. A value of "0" skips the query and the database send entirely and
            ' falls through to the status-message check below.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
                ' Do nothing
            Else

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response after the request counts as a failure and returns False. A
                ' non-zero status code instead ends at the warning below and returns True.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerType: " + gStatusMessage, gMyName)
                    Return False
                End If
                ' Reads status code, severity and message from gResponse into the globals tested
                ' on the next line, so it must run before gStatusCode is read.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' No response argument is passed, so this parses gResponse into
                    ' customerTypeList.
                    WalkCustomerTypeQueryRs(customerTypeList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the total the writers report in RecordEvent. gRecordSent is
                    ' zeroed again so the count during writing starts from 0 after the QuickBooks
                    ' round trip.
                    gtotalRecord = customerTypeList.Count
                    gRecordSent = 0
                    ' In "del" mode on a table with no records, the table is recreated or emptied
                    ' before writing, depending on gCreateTablesFromScratch. In every other case
                    ' existing rows stay, and the writers update or insert around them.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then ' This would mean populating records for first time, even info would have been deleted in tables not queried.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then ' This would mean populating records for first time, even info would have been deleted in tables not queried.
                        DeleteRecordFromDB(TableNameDB, True) ' Delete Everything.
                    End If
                    ' The writers use the connection opened here. Without it the method raises
                    ' CancelEvent and returns False instead of attempting row-by-row writes.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating CustomerType Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Writes every parsed record. Per-row failures are logged inside the writers
                    ' and do not change the True returned here.
                    SendResponseToDatabase()
                    Return True
                End If
            End If


            ' Reached for a zero record count or a non-zero status code. The no-match message is
            ' treated as an empty or unsupported table and is only warned about.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CustomerType is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate CustomerType Table. " + gStatusMessage, gMyName)
            End If
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating CustomerType  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Incremental load: it first applies QuickBooks deletions, then requests records changed since
    ''' the last run and writes them with the same writers Populate uses. Unlike Populate, it
    ''' returns False when QuickBooks reports no matching object. A caller therefore sees False both
    ''' for nothing changed and for real errors; only the log level differs.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CustomerType Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing CustomerType Table.")

            gRecordSent = 0
            ' Only records from this refresh are written; the list from any previous run is
            ' discarded.
            customerTypeList = New List(Of CustomerType)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' ListDeleted
            HandlesDeletedListFromQB()

            ' Runs after HandlesDeletedListFromQB. gResponse is replaced here and the status is
            ' re-read at GetAttributes, so the deleted-list results do not reach the checks below.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CustomerType)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "CustomerType: " + gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            ' Status "0" means changed records came back. They are written without the table
            ' recreation or bulk delete that Populate may do, so existing rows are updated and new
            ' ones inserted.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                WalkCustomerTypeQueryRs(customerTypeList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = customerTypeList.Count
                gRecordSent = 0
                SendResponseToDatabase()
                Return True
            Else
                ' Two spellings of the no-match message are checked. Both are logged as
                ' information rather than errors, but both still return False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "CustomerType table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                End If
                If gStatusMessage = "CustomerType table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                End If
                glog.LogEntry(gError, "Error Refreshing CustomerType table. " + gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CustomerType table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fetches the customer types deleted in QuickBooks into gListDeletedRetList. Depending on two
    ''' independent settings, it then deletes each matching row from the table and/or records the
    ''' deletion through SendListDeletedRecordsToDatabase. Exceptions are logged and swallowed, so
    ''' RefreshFromQB continues with its change query.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.CustomerType)
            ' Uses the deleted-list attribute reader, which sets the gStatusCode tested next.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' Starts True and is passed to DeleteListRecordFromDB with each ListID. It is
                    ' tested after every call, and the PrintData log line is written only while it
                    ' is True.
                    Dim _dbBeforeTraceList As Boolean = True
                    For Each _item In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, _item.ListID, _dbBeforeTraceList)
                        If _dbBeforeTraceList = True Then
                            glog.LogEntry(gInfo, _item.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' Independent of the delete setting above. With both settings on, the same list is
                ' walked twice.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each _item In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_item)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB CustomerType table. " + ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. Rows marked for refresh, add and delete are
    ''' read into customerTypeListToUpd and handled one by one. A failure on one row is logged and
    ''' the loop moves on, while a cancel stops it and returns False. It returns True once the loop
    ''' finishes, whatever the per-row outcomes.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CustomerType table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. CustomerType table.")
            gRecordSent = 0
            ' Request IDs start at 1 and go up by one for every queued row, whether or not it
            ' succeeded. With three rows the IDs are 1, 2 and 3 even if row 2 throws. Only
            ' AddRecords puts the ID into a request.
            Dim _requestID As Integer = 1
            ' Rebuilt for each run. They receive one request/response pair per delete or add
            ' attempt, keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            customerTypeListToUpd = New List(Of CustomerType)
            Dim _tempCustomerType As CustomerType
            ' Start Querying to Database.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    _tempCustomerType = New CustomerType
                    _tempCustomerType.SetDataFromDB(dataReaderObject)
                    customerTypeListToUpd.Add(_tempCustomerType)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    _tempCustomerType = New CustomerType
                    _tempCustomerType.SetDataFromDB(dataReaderObject)
                    customerTypeListToUpd.Add(_tempCustomerType)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    _tempCustomerType = New CustomerType
                    _tempCustomerType.SetDataFromDB(dataReaderObject)
                    customerTypeListToUpd.Add(_tempCustomerType)
                End While
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Totals are taken from the table-list entry for gCurrentTableNameDB. The add and
            ' delete totals become the RecordEvent totals in AddRecords and DeleteRecords.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _item In customerTypeListToUpd
                Try
                    ' gIDKEYUpdating and gUserData carry the row into the handlers. RefreshRecords
                    ' queries QuickBooks by gIDKEYUpdating, the refresh and add paths copy
                    ' gUserData onto the record written back, and every NewError call tags the row
                    ' with gIDKEYUpdating.
                    gIDKEYUpdating = _item.ListID
                    gUserData = _item.UserData
                    ' Operation values are compared exactly as lower-case "delete", "add" and
                    ' "refresh". Any other value is skipped without a log entry but still uses up
                    ' a request ID.
                    If _item.Operation = "delete" Then
                        DeleteRecords(_item)
                    End If
                    If _item.Operation = "add" Then
                        AddRecords(_item, _requestID)
                    End If
                    If _item.Operation = "refresh" Then
                        RefreshRecords(_item)
                    End If
                    _requestID = _requestID + 1
                Catch ex As Exception
                    ' The ID is advanced here as well because the increment above is skipped when
                    ' a handler throws.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CustomerType table. ListID:" + _item.ListID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each row, so the row in progress finishes first. On a
                ' cancelled run TraceUpdateSave is not reached.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CustomerType table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Re-reads one record from QuickBooks by gIDKEYUpdating, not by the argument's ListID, which
    ''' is used only in the exception log. On success the fetched record replaces customerTypeList,
    ''' takes the queued row's UserData, and is written back. The row's operation field is then set
    ''' to "Refreshed".
    ''' </summary>
    Private Sub RefreshRecords(_tempCustomerType As CustomerType)
        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' gIDKEYUpdating was set by UpdateQB to this row's ListID just before the call.
            SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.CustomerType, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                customerTypeList = New List(Of CustomerType)
                ' Passing gResponse explicitly parses this single-record reply. First throws if it
                ' held no CustomerTypeRet, and the catch below logs that.
                WalkCustomerTypeQueryRs(customerTypeList, gResponse)
                customerTypeList.First.UserData = gUserData
                SendResponseToDatabase()
                ' In this class gOperationResult is always assigned just before
                ' SetOperationFieldListID. The ListID used here comes from the parsed record.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, customerTypeList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match case gets a warning and then falls through to the same error log
                ' and NewError as any other failure.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "CustomerType is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database CustomerType Table. " + gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. CustomerType table. ListID:" + _tempCustomerType.ListID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID, and does nothing in trial mode. On success it
    ''' counts the record in gRecordDeleted and, only when gRefreshDatabase is set, removes the row
    ''' locally. On failure it records the error and, when gSetOperationFieldToResult is set, marks
    ''' the row "Error".
    ''' </summary>
    Private Sub DeleteRecords(_tempCustomerType As CustomerType)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteListRecordFromQB(_tempCustomerType.ListID, TableNameQB)
            ' The request and response text are stored under the ListID whatever the outcome. The
            ' response entry joins gResponse and gResponseQBError, so either part may be empty.
            gRequestXmlList.Add(Tuple.Create(_tempCustomerType.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempCustomerType.ListID, gResponse + gResponseQBError))
            ' Status "0" is the success test here, while AddRecords and RefreshRecords test
            ' severity instead.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                ' Progress is reported as deletes done so far over the delete total read in
                ' UpdateQB, for example 2 of 5.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempCustomerType.ListID, gMyName)
                ' gRefreshDatabase decides whether the local table mirrors the QuickBooks delete.
                ' When it is off the row stays and only a warning is logged.
                If gRefreshDatabase = True Then
                    DeleteListRecordFromDB(TableNameDB, _tempCustomerType.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempCustomerType.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CustomerType. Record: " + _tempCustomerType.ListID + ". " + gStatusMessage, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CustomerType table. ListID:" + _tempCustomerType.ListID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Creates one record in QuickBooks from a database row. The row is validated first, then its
    ''' own XML is wrapped in a header and footer carrying _requestID and sent. Validation and build
    ''' errors stop before anything is sent. When the add succeeds and gRefreshDatabase is set, the
    ''' local row is swapped for the record QuickBooks returned.
    ''' </summary>
    Private Sub AddRecords(_tempCustomerType As CustomerType, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _errorString As String = ""
            ' An empty string from the check means the row can be sent. Any other text is the
            ' reason it was rejected, and it goes into the response list, the log and NewError.
            _errorString = _tempCustomerType.CheckBeforeSend_AddRq()
            If _errorString = "" Then
                ' Header, body and footer must be built on gXmlBuilder in this order before
                ' NewSendRequest sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the add here. Nothing is sent, and
                ' the record is marked as a failed add.
                _errorString = _tempCustomerType.BuildXml_AddRq
                If _errorString <> "" Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The raw response text lands in gResponse, which both the attribute reader and
                ' the parser below read.
                gResponse = gXmlBuilder.NewSendRequest
                ' A non-empty gResponseQBError forces gOperationResult to "Error" even when the
                ' severity reads otherwise.
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempCustomerType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCustomerType.ListID, gResponse + gResponseQBError))
                ' gRecordAdded counts only the adds that succeeded, and RecordEvent is raised
                ' only for them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' Delete the record locally and replace it with the one we just got from QB.
                    If gRefreshDatabase Then
                        ' The old row is deleted by the ListID it had in the database. The add
                        ' response is then parsed with _AddRs True, so CustomerTypeAddRs is read
                        ' instead of CustomerTypeQueryRs, and the row is written and marked under
                        ' the ListID from that response.
                        DeleteListRecordFromDB(TableNameDB, _tempCustomerType.ListID)
                        customerTypeList = New List(Of CustomerType)
                        WalkCustomerTypeQueryRs(customerTypeList, gResponse, True)
                        ' WalkCustomerTypeRet never sets UserData, so the queued row's value is
                        ' carried over from gUserData.
                        customerTypeList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, customerTypeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row keeps its ListID. It is marked
                        ' "Added" only when gSetOperationFieldToResult is set, and otherwise
                        ' gOperationResult keeps the value assigned above.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                        End If
                    End If
                Else
                    ' Unlike the validation-failure branch, a QuickBooks failure marks the row
                    ' "Error" whatever gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CustomerType. " + gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Nothing was built for this row, so the request list gets whatever gXmlBuilder
                ' currently holds, and the response list gets the validation message.
                gRequestXmlList.Add(Tuple.Create(_tempCustomerType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCustomerType.ListID, _errorString))
                glog.LogEntry(gError, "CustomerType table. ListID: " + _tempCustomerType.ListID + ". Error . " + _errorString, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _errorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CustomerType table. ListID:" + _tempCustomerType.ListID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the writer by gDatabaseSchema.DbType. Azure shares the SQL Server writer, and any type
    ''' not listed writes nothing. Exceptions that escape a writer are only logged here, with no
    ''' NewError entry.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select


        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending CustomerType Response to database. " + ex.Message, gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes customerTypeList to Access through OleDb. Each record is first counted by ListID,
    ''' then either updated or inserted using only its non-empty fields, so empty fields never
    ''' overwrite stored values. Each record has its own Try: a bad value is logged with the SQL
    ''' text built so far, and the next record is processed.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _commandString As String = ""
        Dim _insertQuery As String = ""
        Dim _fieldList As String = ""
        Dim _valueList As String = ""
        '   Commands
        Dim _count As Object = 0

        For Each _item In customerTypeList
            Try
                ' A cancel exits the whole writer. Records after this one stay unwritten, and
                ' records already written stay in the table.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent counts records attempted, including ones whose write then fails, so
                ' RecordEvent can reach gtotalRecord even when errors occur.
                gRecordSent += 1
                _insertQuery = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Find out if the record is already on the database.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    ' The count query runs when UserData is supported, when gAppendData is empty,
                    ' or when the table already had rows. Otherwise it is skipped and the record
                    ' is inserted.
                    _commandString = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(_commandString, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", _item.ListID)
                    _count = commandAccess.ExecuteScalar()
                End If

                ' _count is an Object holding whatever ExecuteScalar returned, and it is compared
                ' with 0 late-bound.
                If _count > 0 Then

                    ' Example: with TimeCreated empty and TimeModified and Name set, the text
                    ' becomes "UPDATE customertype Set ,TimeModified=@TimeModified,Name=@Name".
                    ' The Replace below then removes the comma after Set.
                    _insertQuery = "UPDATE customertype Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If _item.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the text that
                            ' DateTimeFromQBToDB produced must be readable in that culture. A value it cannot
                            ' parse throws, and the catch below skips the whole row.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _insertQuery = _insertQuery & "TimeCreated=@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _insertQuery = _insertQuery & ",TimeModified=@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _insertQuery = _insertQuery & ",EditSequence=@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _insertQuery = _insertQuery & ",Name=@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _insertQuery = _insertQuery & ",FullName=@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Other text throws, and the catch skips the row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _insertQuery = _insertQuery & ",IsActive=@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _insertQuery = _insertQuery & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _insertQuery = _insertQuery & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            ' Integer.Parse throws on non-numeric text, which skips the row
                            ' through the catch.
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _insertQuery = _insertQuery & ",Sublevel=@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _insertQuery = _insertQuery & ",UserData=@UserData"
                        End If
                        ' Only matters when TimeCreated was empty, because otherwise the first
                        ' field carries no leading comma.
                        _insertQuery = _insertQuery.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")

                        ' OleDb binds parameters by position, not by name. ListID must therefore
                        ' be added last here, to match the WHERE placeholder that comes last in
                        ' the text.
                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _insertQuery = _insertQuery & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    ' gRowsUpdated and gRowsAdded count successful statements only, since an
                    ' exception skips the increment.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _fieldList = ""
                    _valueList = ""
                    _insertQuery = "INSERT INTO customertype ( "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' For the insert, ListID is added first to match its first place in both
                        ' lists. The order of the AddWithValue calls must follow the order of the
                        ' placeholders.
                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _fieldList = _fieldList & "ListID"
                            _valueList = _valueList & "@ListID"
                        End If
                        If _item.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _fieldList = _fieldList & ",TimeCreated"
                            _valueList = _valueList & ",@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _fieldList = _fieldList & ",TimeModified"
                            _valueList = _valueList & ",@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _fieldList = _fieldList & ",EditSequence"
                            _valueList = _valueList & ",@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _fieldList = _fieldList & ",Name"
                            _valueList = _valueList & ",@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _fieldList = _fieldList & ",FullName"
                            _valueList = _valueList & ",@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _fieldList = _fieldList & ",IsActive"
                            _valueList = _valueList & ",@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _fieldList = _fieldList & ",ParentRef_ListID"
                            _valueList = _valueList & ",@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _fieldList = _fieldList & ",ParentRef_FullName"
                            _valueList = _valueList & ",@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _fieldList = _fieldList & ",Sublevel"
                            _valueList = _valueList & ",@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _fieldList = _fieldList & ",UserData"
                            _valueList = _valueList & ",@UserData"
                        End If

                        ' Example: with ListID, Name and IsActive set, this gives "INSERT INTO
                        ' customertype ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive
                        ' )".
                        _insertQuery = _insertQuery & _fieldList & " ) VALUES ( " & _valueList & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The log includes the SQL text built so far, which ties a failed value to its
                ' column.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" + _item.ListID + ". " + _insertQuery + " " + ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same update-or-insert logic as AccessPopulate, over oConnSQL, and also used for Azure.
    ''' SqlClient binds @ parameters by name, so the parameter order does not have to match the
    ''' text.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim _commandString As String = ""
        Dim _insertQuery As String = ""
        Dim _fieldList As String = ""
        Dim _valueList As String = ""
        '   Commands
        Dim _count As Object = 0

        For Each _item In customerTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertQuery = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Find out if the record is already on the database.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    _commandString = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(_commandString, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", _item.ListID)
                    ' Returns the COUNT(*) value for this ListID; zero sends the record to INSERT.
                    _count = commandSQL.ExecuteScalar()
                End If

                If _count > 0 Then

                    _insertQuery = "UPDATE customertype Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _item.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _insertQuery = _insertQuery & "TimeCreated=@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _insertQuery = _insertQuery & ",TimeModified=@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _insertQuery = _insertQuery & ",EditSequence=@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _insertQuery = _insertQuery & ",Name=@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _insertQuery = _insertQuery & ",FullName=@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _insertQuery = _insertQuery & ",IsActive=@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _insertQuery = _insertQuery & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _insertQuery = _insertQuery & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _insertQuery = _insertQuery & ",Sublevel=@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _insertQuery = _insertQuery & ",UserData=@UserData"
                        End If
                        ' Removes the leading comma when TimeCreated was empty, as in the Access
                        ' writer.
                        _insertQuery = _insertQuery.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")

                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _insertQuery = _insertQuery & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _fieldList = ""
                    _valueList = ""
                    _insertQuery = "INSERT INTO customertype ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _fieldList = _fieldList & "ListID"
                            _valueList = _valueList & "@ListID"
                        End If
                        If _item.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _fieldList = _fieldList & ",TimeCreated"
                            _valueList = _valueList & ",@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _fieldList = _fieldList & ",TimeModified"
                            _valueList = _valueList & ",@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _fieldList = _fieldList & ",EditSequence"
                            _valueList = _valueList & ",@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _fieldList = _fieldList & ",Name"
                            _valueList = _valueList & ",@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _fieldList = _fieldList & ",FullName"
                            _valueList = _valueList & ",@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _fieldList = _fieldList & ",IsActive"
                            _valueList = _valueList & ",@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _fieldList = _fieldList & ",ParentRef_ListID"
                            _valueList = _valueList & ",@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _fieldList = _fieldList & ",ParentRef_FullName"
                            _valueList = _valueList & ",@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _fieldList = _fieldList & ",Sublevel"
                            _valueList = _valueList & ",@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _fieldList = _fieldList & ",UserData"
                            _valueList = _valueList & ",@UserData"
                        End If

                        _insertQuery = _insertQuery & _fieldList & " ) VALUES ( " & _valueList & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" + _item.ListID + ". " + _insertQuery + " " + ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' MySQL form of the same logic over oConnMySQL, using @ placeholders with MySqlCommand.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim _commandString As String = ""
        Dim _insertQuery As String = ""
        Dim _fieldList As String = ""
        Dim _valueList As String = ""
        '   Commands
        Dim _count As Object = 0

        For Each _item In customerTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertQuery = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Find out if the record is already on the database.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    _commandString = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(_commandString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _item.ListID)
                    _count = commandMySQL.ExecuteScalar()
                End If

                If _count > 0 Then

                    _insertQuery = "UPDATE customertype Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _item.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _insertQuery = _insertQuery & "TimeCreated=@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _insertQuery = _insertQuery & ",TimeModified=@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _insertQuery = _insertQuery & ",EditSequence=@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _insertQuery = _insertQuery & ",Name=@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _insertQuery = _insertQuery & ",FullName=@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _insertQuery = _insertQuery & ",IsActive=@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _insertQuery = _insertQuery & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _insertQuery = _insertQuery & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _insertQuery = _insertQuery & ",Sublevel=@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _insertQuery = _insertQuery & ",UserData=@UserData"
                        End If
                        ' Same comma cleanup after Set when TimeCreated is absent.
                        _insertQuery = _insertQuery.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")

                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _insertQuery = _insertQuery & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _fieldList = ""
                    _valueList = ""
                    _insertQuery = "INSERT INTO customertype ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _item.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _item.ListID)
                            _fieldList = _fieldList & "ListID"
                            _valueList = _valueList & "@ListID"
                        End If
                        If _item.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_item.TimeCreated))
                            _fieldList = _fieldList & ",TimeCreated"
                            _valueList = _valueList & ",@TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_item.TimeModified))
                            _fieldList = _fieldList & ",TimeModified"
                            _valueList = _valueList & ",@TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _item.EditSequence)
                            _fieldList = _fieldList & ",EditSequence"
                            _valueList = _valueList & ",@EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _item.Name)
                            _fieldList = _fieldList & ",Name"
                            _valueList = _valueList & ",@Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _item.FullName)
                            _fieldList = _fieldList & ",FullName"
                            _valueList = _valueList & ",@FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_item.IsActive))
                            _fieldList = _fieldList & ",IsActive"
                            _valueList = _valueList & ",@IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _item.ParentRef_ListID)
                            _fieldList = _fieldList & ",ParentRef_ListID"
                            _valueList = _valueList & ",@ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _item.ParentRef_FullName)
                            _fieldList = _fieldList & ",ParentRef_FullName"
                            _valueList = _valueList & ",@ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_item.Sublevel))
                            _fieldList = _fieldList & ",Sublevel"
                            _valueList = _valueList & ",@Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _item.UserData)
                            _fieldList = _fieldList & ",UserData"
                            _valueList = _valueList & ",@UserData"
                        End If

                        _insertQuery = _insertQuery & _fieldList & " ) VALUES ( " & _valueList & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" + _item.ListID + ". " + _insertQuery + " " + ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Oracle form over oConnOracle. Placeholders carry a colon prefix in the text while parameter
    ''' names have none. IsActive and Sublevel are passed as their raw strings rather than converted
    ''' to Boolean and Integer as in the other writers.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _commandString As String = ""
        Dim _insertQuery As String = ""
        Dim _fieldList As String = ""
        Dim _valueList As String = ""
        '   Commands
        Dim _count As Object = 0

        For Each _item In customerTypeList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertQuery = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Find out if the record is already on the database.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    _commandString = "SELECT COUNT(*) FROM customertype WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_commandString, oConnOracle)
                    ' OracleCommand binds by position unless BindByName is set, so parameters are
                    ' added in the same order their placeholders appear.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _item.ListID))
                    _count = commandOracle.ExecuteScalar()
                End If

                If _count > 0 Then

                    _insertQuery = "UPDATE customertype Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _item.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_item.TimeCreated)))
                            _insertQuery = _insertQuery & "TimeCreated=:TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_item.TimeModified)))
                            _insertQuery = _insertQuery & ",TimeModified=:TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _item.EditSequence))
                            _insertQuery = _insertQuery & ",EditSequence=:EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _item.Name))
                            _insertQuery = _insertQuery & ",Name=:Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", _item.FullName))
                            _insertQuery = _insertQuery & ",FullName=:FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _item.IsActive))
                            _insertQuery = _insertQuery & ",IsActive=:IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", _item.ParentRef_ListID))
                            _insertQuery = _insertQuery & ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", _item.ParentRef_FullName))
                            _insertQuery = _insertQuery & ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", _item.Sublevel))
                            _insertQuery = _insertQuery & ",Sublevel=:Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _item.UserData))
                            _insertQuery = _insertQuery & ",UserData=:UserData"
                        End If
                        ' Same comma cleanup as the other writers when TimeCreated is absent.
                        _insertQuery = _insertQuery.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")

                        If _item.ListID <> "" Then
                            ' ListID is added last to match the WHERE clause at the end of the
                            ' text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _item.ListID))
                            _insertQuery = _insertQuery & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _fieldList = ""
                    _valueList = ""
                    _insertQuery = "INSERT INTO customertype ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _item.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _item.ListID))
                            _fieldList = _fieldList & "ListID"
                            _valueList = _valueList & ":ListID"
                        End If
                        If _item.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_item.TimeCreated)))
                            _fieldList = _fieldList & ",TimeCreated"
                            _valueList = _valueList & ",:TimeCreated"
                        End If
                        If _item.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_item.TimeModified)))
                            _fieldList = _fieldList & ",TimeModified"
                            _valueList = _valueList & ",:TimeModified"
                        End If
                        If _item.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _item.EditSequence))
                            _fieldList = _fieldList & ",EditSequence"
                            _valueList = _valueList & ",:EditSequence"
                        End If
                        If _item.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _item.Name))
                            _fieldList = _fieldList & ",Name"
                            _valueList = _valueList & ",:Name"
                        End If
                        If _item.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", _item.FullName))
                            _fieldList = _fieldList & ",FullName"
                            _valueList = _valueList & ",:FullName"
                        End If
                        If _item.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _item.IsActive))
                            _fieldList = _fieldList & ",IsActive"
                            _valueList = _valueList & ",:IsActive"
                        End If
                        If _item.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", _item.ParentRef_ListID))
                            _fieldList = _fieldList & ",ParentRef_ListID"
                            _valueList = _valueList & ",:ParentRef_ListID"
                        End If
                        If _item.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", _item.ParentRef_FullName))
                            _fieldList = _fieldList & ",ParentRef_FullName"
                            _valueList = _valueList & ",:ParentRef_FullName"
                        End If
                        If _item.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", _item.Sublevel))
                            _fieldList = _fieldList & ",Sublevel"
                            _valueList = _valueList & ",:Sublevel"
                        End If
                        If _item.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _item.UserData))
                            _fieldList = _fieldList & ",UserData"
                            _valueList = _valueList & ",:UserData"
                        End If

                        ' Example: with ListID and Name set, this gives "INSERT INTO customertype
                        ' ( ListID,Name ) VALUES ( :ListID,:Name )".
                        _insertQuery = _insertQuery & _fieldList & " ) VALUES ( " & _valueList & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _insertQuery
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" + _item.ListID + ". " + _insertQuery + " " + ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Parses a response into _customerTypeList, appending without clearing, so callers reset the
    ''' list first. The XML comes from _Response when it is given, otherwise from gResponse. Parse
    ''' errors are logged and leave the list with whatever had been added so far.
    ''' </summary>
    Private Sub WalkCustomerTypeQueryRs(_customerTypeList As List(Of CustomerType), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            Dim _xmlDocument As New Xml.XmlDocument
            If _Response <> "" Then
                _xmlDocument.LoadXml(_Response)
            Else
                _xmlDocument.LoadXml(gResponse)
            End If


            Dim _responseList As Xml.XmlNodeList
            ' Add responses wrap the record in CustomerTypeAddRs, while query and refresh
            ' responses use CustomerTypeQueryRs. With the wrong flag no element matches and
            ' nothing is added.
            If _AddRs Then
                _responseList = _xmlDocument.GetElementsByTagName("CustomerTypeAddRs")
            Else
                _responseList = _xmlDocument.GetElementsByTagName("CustomerTypeQueryRs")
            End If
            If _responseList.Count > 0 Then
                ' Only the first matching element is kept in gResponseNode. The status test that
                ' follows uses gStatusCode from the last attribute call, and Convert.ToInt32
                ' throws on non-numeric text, which ends the parse in the catch.
                gResponseNode = _responseList.Item(0)
                'Check the status code, info, and severity
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // searches the whole document that holds gResponseNode, not
                    ' only its children, so every CustomerTypeRet in the response is collected.
                    Dim _oCustomerTypeRetList As Xml.XmlNodeList = gResponseNode.SelectNodes("//CustomerTypeRet")
                    For _iCustomerTypeRet As Integer = 0 To _oCustomerTypeRetList.Count - 1
                        Dim oCustomerTypeRet As Xml.XmlNode = _oCustomerTypeRetList.Item(_iCustomerTypeRet)
                        ' Each element is converted and appended in document order.
                        WalkCustomerTypeRet(oCustomerTypeRet, _customerTypeList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing CustomerType Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerTypeQueryRs", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one CustomerType from a CustomerTypeRet node. Each field is set only when its child
    ''' element exists, and time values go through DateTimeFromQBToDB, whose output the writers
    ''' later pass to Convert.ToDateTime. The record is appended only after every field is read, so
    ''' an exception leaves the list unchanged.
    ''' </summary>
    Private Sub WalkCustomerTypeRet(CustomerTypeRet As System.Xml.XmlNode, _customerTypeList As List(Of CustomerType))
        Try

            ' A Nothing node is ignored rather than adding an empty record.
            If CustomerTypeRet Is Nothing Then Exit Sub
            Dim _customerType As New CustomerType
            With _customerType
                If CustomerTypeRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = CustomerTypeRet.SelectSingleNode("./ListID").InnerText
                If CustomerTypeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(CustomerTypeRet.SelectSingleNode("./TimeCreated").InnerText)
                If CustomerTypeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(CustomerTypeRet.SelectSingleNode("./TimeModified").InnerText)
                If CustomerTypeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CustomerTypeRet.SelectSingleNode("./EditSequence").InnerText
                If CustomerTypeRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = CustomerTypeRet.SelectSingleNode("./Name").InnerText
                If CustomerTypeRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = CustomerTypeRet.SelectSingleNode("./FullName").InnerText
                If CustomerTypeRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = CustomerTypeRet.SelectSingleNode("./IsActive").InnerText
                ' The ParentRef pair is read only under a ParentRef element. Its ListID and
                ' FullName go into the flattened ParentRef_ListID and ParentRef_FullName fields.
                If CustomerTypeRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If CustomerTypeRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = CustomerTypeRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If CustomerTypeRet.SelectSingleNode("./ParentRef/FullName ") IsNot Nothing Then .ParentRef_FullName = CustomerTypeRet.SelectSingleNode("./ParentRef/FullName ").InnerText
                End If
                If CustomerTypeRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = CustomerTypeRet.SelectSingleNode("./Sublevel").InnerText
            End With
            _customerTypeList.Add(_customerType)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerTypeRet", ex.Message)
        End Try
    End Sub
    '''
    ''' Events
    '''
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Reports records done over records expected. The pair depends on the raiser: sent over total
    ''' in the writers, added over the add total in AddRecords, and deleted over the delete total in
    ''' DeleteRecords.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a gCancel check finds it set, and also when Populate cannot open the
    ''' database connection. The raising method then returns or exits without further work.
    ''' </summary>
    Public Event CancelEvent()


End Class
