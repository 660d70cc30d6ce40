' Moves sales-rep list records between QuickBooks and a relational table, in either direction.
' Populate and RefreshFromQB request SalesRep data and parse each SalesRepRet into salesRepList
' through WalkSalesRepQueryRs and WalkSalesRepRet. SendResponseToDatabase then upserts that list
' with the writer chosen by gDatabaseSchema.DbType. UpdateQB goes the other way: it loads flagged
' database rows into salesRepListToUpd and sends each to a delete, add, mod or refresh handler
' according to its Operation text. Every step shares module-level globals for the reply, status,
' counters and the cancel flag, so each request is parsed before the next one is issued.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports SDKCore10.Module_SDKCore
Imports SDKDB10.CreateDB
Imports IxlaTra.Common
Imports LSSchedulerServerController.SchedulerController

Public Class SalesReps
    ''' <summary>
    ''' Holds the records parsed from the most recent reply. SendResponseToDatabase writes exactly
    ''' this list, so every path that parses a reply assigns a new list first. Reusing the old list
    ''' would resend earlier records along with the new ones.
    ''' </summary>
    Public salesRepList As New List(Of SalesRep)
    ''' <summary>
    ''' Holds the database rows that have a pending operation. UpdateQB recreates it on each call,
    ''' fills it from four queries and walks it once, in the order the rows were appended.
    ''' </summary>
    Public salesRepListToUpd As New List(Of SalesRep)
    ''' <summary>
    ''' TableNameQB names the request type, the trace and every NewError entry. TableNameDB is the
    ''' name passed to the database helpers such as DeleteRecordFromDB, DeleteListRecordFromDB and
    ''' SetOperationFieldListID.
    ''' </summary>
    Public Const TableNameQB As String = "SalesRep"
    Public Const TableNameDB As String = "salesrep"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.SalesRep
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' Progress events for whoever listens. RecordEvent carries (done, total). During a populate
    ''' these are (gRecordSent, gtotalRecord). In UpdateQB they are the success counter of the
    ''' operation and its expected count. CancelEvent is raised each time a check finds gCancel set,
    ''' just before the method returns.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event StatusEvent(_Status As String)
    Public Event CancelEvent()

    ''' <summary>
    ''' Loads the whole table, in a fixed order: count query, full request, status parse, record
    ''' walk, optional table reset, connection open, then the upsert. It returns False on a cancel,
    ''' an empty reply, status -1, a failed connection or an exception. The no-data case and an
    ''' unrecognised status both return True after a warning, so a caller treats them as finished
    ''' rather than failed.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating SalesRep Table.", gMyName)
            RaiseEvent StatusEvent("Populating SalesRep Table.")

            ' The counters and the list are reset first, so progress numbers and the upsert start
            ' from zero even if an earlier populate or refresh left values behind.
            gRecordSent = 0
            salesRepList = New List(Of SalesRep)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between steps, not during them. A cancel takes effect at the next
            ' check and leaves any step that has already finished in place.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' gRetCount is compared as text. When it is exactly "0", the request block below is
            ' skipped and control drops to the status-message checks at the end of the Try, which
            ' log a warning and return True.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply leaves nothing to parse. gStatusMessage is logged as the reason
                ' and the populate counts as failed.
                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName)
                    Return False ' Nothing to do
                End If

                ' The outcome of GetAttributes is read through gStatusCode. "-1" fails, and "0"
                ' goes on to the walk. Any other code skips the walk and reaches the warning at
                ' the end, which still returns True.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName)
                    Return False ' Nothing to do
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' No reply text is passed, so the walk parses gResponse into salesRepList. The
                    ' count of that list becomes gtotalRecord, the total that RecordEvent later
                    ' reports.
                    WalkSalesRepQueryRs(salesRepList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    gtotalRecord = salesRepList.Count
                    gRecordSent = 0
                    ' The table is reset only when gAppendData is "del" and gTableHasRecords is
                    ' False. For example, gAppendData = "del", gCreateTablesFromScratch = True and
                    ' gTableHasRecords = False recreate salesrep through CreateTable. With
                    ' gCreateTablesFromScratch = False, the same case clears the rows through
                    ' DeleteRecordFromDB instead. Any other combination keeps the existing rows,
                    ' and the upsert updates or inserts on top of them.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after the reset and before the upsert, because the
                    ' writers use the shared connection objects directly. A failed open raises
                    ' CancelEvent as well as logging, so listeners see it the same way as a
                    ' cancel.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating SalesRep Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The writers log and skip failures per row. True here means the reply was
                    ' walked and sent, not that every row was written.
                    SendResponseToDatabase()

                    Return True
                End If
            End If

            ' This is an exact text match on gStatusMessage. The case is treated as an empty table
            ' rather than an error, and returns True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesRep is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate SalesRep Table. " & gStatusMessage, gMyName)
            Return True

        Catch ex As Exception
            ' Exceptions from any step above that are not caught lower down end here, and NewError
            ' records them under TableNameQB.
            glog.LogEntry(gError, "Error Populating SalesRep Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating SalesRep Table. ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load. Unlike Populate, it skips the record-count query, the table reset and the
    ''' connection open. It handles QuickBooks deletions first. Every outcome other than status "0"
    ''' returns False, including the case where nothing has changed.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing SalesRep Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing SalesRep Table.")

            gRecordSent = 0
            salesRepList = New List(Of SalesRep)


            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the modified-records request, so deleted records are handled before
            ' changed ones are upserted. Its errors are caught inside it, so the refresh continues
            ' even when this step fails.
            HandlesDeletedListFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The reply and status gates are the same as in Populate: an empty reply or status -1
            ' is logged as an error and returns False.
            If gResponse = "" Then
                glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "SalesRep: " & gStatusMessage, gMyName)
                Return False
            End If

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkSalesRepQueryRs(salesRepList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The totals are set after the walk, so RecordEvent reports against the number of
                ' changed records rather than the size of the table.
                gtotalRecord = salesRepList.Count
                gRecordSent = 0
                ' SendResponseToDatabase runs with whatever connection objects are already set;
                ' this method does not open one.
                SendResponseToDatabase()

                Return True
            End If

            ' Two message texts are checked: the plain one, and a variant prefixed with "SalesRep
            ' table. ". Both are logged as info meaning nothing changed since the last run, yet
            ' the function still returns False. By the return value alone, a caller cannot tell
            ' this case from a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesRep table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = "SalesRep table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing SalesRep table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesRep table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the QuickBooks deleted-list reply for this table and applies it to the database in up
    ''' to two independent ways, each behind its own flag. One deletes matching rows by ListID; the
    ''' other sends each deleted entry through SendListDeletedRecordsToDatabase. With both flags
    ''' set, both run. With neither set, the entries are parsed and then left unused.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            ' The deleted list is walked only on status "0". Any other status does nothing and
            ' records no error.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' _resetDeleteList starts True and is passed on every call. The log line for
                    ' an entry is written whenever the flag is still True after that entry's
                    ' delete call.
                    Dim _resetDeleteList As Boolean = True
                    For Each _listDeleted In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, _listDeleted.ListID, _resetDeleteList)
                        If _resetDeleteList Then glog.LogEntry(gInfo, _listDeleted.PrintData, "ListDeleted")
                    Next
                End If
                ' Walks the same gListDeletedRetList that WalkListDeletedRetQueryRs filled above,
                ' whether or not the rows were deleted.
                If gSendDeletedRecordsToDatabase Then
                    For Each _listDeleted In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_listDeleted)
                    Next
                End If

            End If
        Catch ex As Exception
            ' The error is logged and recorded but not rethrown, so RefreshFromQB goes on with its
            ' own request.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB SalesRep table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes database changes to QuickBooks. Rows come from four queries (refresh, update, add,
    ''' delete) appended to one list, so they are handled in that order: all refreshes, then
    ''' updates, then adds, then deletes. Each row goes to at most one handler, chosen by its
    ''' Operation text. The function returns True when the loop finishes even if some rows failed,
    ''' and False on a cancel or an outer exception.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesRep table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesRep table.")
            gRecordSent = 0
            ' _tempCounter is the request ID for add and mod requests. It starts at 1 and advances
            ' once per row, including rows that failed or matched no operation. For example, if
            ' the third row in the list is an add, it is sent with request ID 3.
            Dim _tempCounter As Integer = 1
            ' The request and response lists are reset for each run. The handlers append one
            ' (ListID, XML) pair per attempted row, so callers outside this class can read what
            ' was sent and received.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            salesRepListToUpd = New List(Of SalesRep)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Each reader is drained into salesRepListToUpd and closed before the next query is
            ' assigned to the shared dataReaderObject. A reader that is Nothing is skipped, and
            ' that query adds no rows.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempSalesRep As New SalesRep
                    _tempSalesRep.SetDataFromDB(dataReaderObject)
                    salesRepListToUpd.Add(_tempSalesRep)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempSalesRep As New SalesRep
                    _tempSalesRep.SetDataFromDB(dataReaderObject)
                    salesRepListToUpd.Add(_tempSalesRep)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempSalesRep As New SalesRep
                    _tempSalesRep.SetDataFromDB(dataReaderObject)
                    salesRepListToUpd.Add(_tempSalesRep)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempSalesRep As New SalesRep
                    _tempSalesRep.SetDataFromDB(dataReaderObject)
                    salesRepListToUpd.Add(_tempSalesRep)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The expected counts come from the table-list entry named by gCurrentTableNameDB. The
            ' delete, add and mod handlers pass them as the second argument of RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _tempSalesRep In salesRepListToUpd
                Try
                    ' Both globals are set before dispatch because the handlers read them instead
                    ' of the row. RefreshRecords queries by gIDKEYUpdating, add and mod copy
                    ' gUserData onto the re-parsed record, and error entries are tagged with
                    ' gIDKEYUpdating.
                    gIDKEYUpdating = _tempSalesRep.ListID
                    gUserData = _tempSalesRep.UserData

                    ' Operation is compared to exact lowercase text. A value such as "Add", or any
                    ' other text, matches no handler, so the row is passed over while the counter
                    ' still advances.
                    If _tempSalesRep.Operation = "delete" Then DeleteRecords(_tempSalesRep)
                    If _tempSalesRep.Operation = "add" Then AddRecords(_tempSalesRep, _tempCounter)
                    If _tempSalesRep.Operation = "update" Then ModRecords(_tempSalesRep, _tempCounter)
                    If _tempSalesRep.Operation = "refresh" Then RefreshRecords(_tempSalesRep)

                    _tempCounter = _tempCounter + 1

                Catch ex As Exception
                    ' A row's exception is logged against its ListID and the loop moves on. The
                    ' counter advances here as well, so the next row does not reuse this row's
                    ' request ID.
                    _tempCounter = _tempCounter + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each row, so a row that has started always completes.
                ' Returning here also skips TraceUpdateSave.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesRep table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database row with
    ''' it. On success, the parsed record receives the row's UserData, is upserted, and the row's
    ''' operation field is set to "Refreshed". If the walk yields no record, First throws, and the
    ''' catch below logs the failure against this ListID.
    ''' </summary>
    Private Sub RefreshRecords(_tempSalesRep As SalesRep)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success is judged by a severity other than "Error" and a non-empty reply;
            ' gStatusCode is not consulted here, unlike in Populate.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                salesRepList = New List(Of SalesRep)
                WalkSalesRepQueryRs(salesRepList, gResponse)
                salesRepList.First.UserData = gUserData
                SendResponseToDatabase()
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, salesRepList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match message gets an extra warning, but the error log and the NewError
                ' entry below are written for every failure, including this one.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "SalesRep is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database SalesRep Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub

    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID. In trial mode it returns before sending
    ''' anything, so no XML pair is stored and the row's operation field is left unchanged.
    ''' </summary>
    Private Sub DeleteRecords(_tempSalesRep As SalesRep)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteListRecordFromQB(_tempSalesRep.ListID, TableNameQB)
            'Store the ListID & xmlString value to our global collection so we can access it outside the class/dll
            gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
            ' The pair is stored whether or not the delete succeeded. The stored response is
            ' gResponse followed by gResponseQBError, so any error text is kept together with the
            ' reply.
            gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse + gResponseQBError))
            ' Success is status "0". gRecordDeleted is incremented before RecordEvent, so the
            ' event count includes this record. With gRefreshDatabase, the matching database row
            ' is also removed by the same ListID; without it, the database keeps the row.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesRep.ListID, gMyName)
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempSalesRep.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesRep.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                ' On failure, the row's operation field becomes "Error" only when
                ' gSetOperationFieldToResult is set. NewError and the log entry are written either
                ' way.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesRep. Record: " & _tempSalesRep.ListID & ". " & gStatusMessage, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub

    ''' <summary>
    ''' Adds one database row to QuickBooks after two checks. CheckBeforeSend_AddRq validates the
    ''' row, and an empty result means it passed. BuildXml_AddRq then writes the body between the
    ''' header, which carries _requestID, and the footer. The request is sent, the reply parsed and
    ''' the pair stored. A pre-check failure, a builder failure and a sent request each store their
    ''' own pair.
    ''' </summary>
    Private Sub AddRecords(_tempSalesRep As SalesRep, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If


            Dim _tempResponse As String
            _tempResponse = ""
            _tempResponse = _tempSalesRep.CheckBeforeSend_AddRq
            ' Only an empty pre-check result goes on to build and send. Any returned text is taken
            ' as the reason the row cannot be added.
            If _tempResponse = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add here: nothing is sent or counted, and the row is marked
                ' like a rejected add.
                _tempResponse = _tempSalesRep.BuildXml_AddRq
                If _tempResponse <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, _tempResponse))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                'Send SalesRep AddRq to QuickBooks
                gResponse = gXmlBuilder.NewSendRequest()
                ' The reply just sent is held in gResponse. GetAttributesFromAddRs runs before the
                ' checks below, which read gStatusSeverity, gResponseQBError and gResponse.
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult is first set from the reply: "Error" when gResponseQBError has
                ' text, otherwise gStatusSeverity. The success and failure branches below
                ' overwrite it with "Added" or "Error" wherever they write the operation field.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Store the ListID & xmlString value to our global collection so we can access it outside the class/dll
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse + gResponseQBError))
                ' Counts only the adds that succeeded, before RecordEvent reports it.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase, the source row is deleted by its database ListID and
                    ' replaced by the record parsed from the AddRs reply, which receives the row's
                    ' UserData. The operation field is then set using the ListID from the reply,
                    ' because that is the key the new row carries.
                    If gRefreshDatabase Then
                        DeleteListRecordFromDB(TableNameDB, _tempSalesRep.ListID)
                        salesRepList = New List(Of SalesRep)
                        WalkSalesRepQueryRs(salesRepList, gResponse, True)
                        salesRepList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, salesRepList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the row keeps its own values and is marked
                        ' "Added", and only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                        End If
                    End If

                Else
                    ' A rejected add marks the row "Error" whether or not
                    ' gSetOperationFieldToResult is set. The pre-check failure branch below, by
                    ' contrast, follows that flag.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: SalesRep. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' Pre-check failure: nothing was sent. The pre-check text is stored as the
                ' response for this ListID and passed to NewError.
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, _tempResponse))
                glog.LogEntry(gError, "SalesRep table. ListID: " & _tempSalesRep.ListID & ". Error . " & _tempResponse, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _tempResponse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub

    ''' <summary>
    ''' Modifies one record in QuickBooks. It follows AddRecords step for step, with one addition:
    ''' the Letsgoagain loop that resends after status 3200. On success with gRefreshDatabase, it
    ''' upserts the reply without first deleting the row.
    ''' </summary>
    Private Sub ModRecords(_tempSalesRep As SalesRep, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim _tempResponse, _tempCheckResponse As String
            _tempResponse = ""
            _tempCheckResponse = ""
            _tempCheckResponse = _tempSalesRep.CheckBeforeSend_ModRq
            If _tempCheckResponse = "" Then
Letsgoagain:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A builder error (logged and recorded by the builder) marks the row like a
                ' rejected mod.
                _tempResponse = _tempSalesRep.BuildXml_ModRq
                If _tempResponse <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, _tempResponse))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Return
                End If
                BuildXmlTableFooterModRq(TableNameQB)

                'Send SalesRep ModRq to QuickBooks
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)

                ' On status 3200, the ModRs reply is walked into a throwaway list and its
                ' EditSequence is copied onto the row. Control then jumps back to rebuild the
                ' header, body and footer with the same request ID and resend.
                ' Convert.ToInt32("3200") is positive, so the walk's negative-status exit is not
                ' taken. The loop repeats for as long as each reply carries 3200.
                If gStatusCode = "3200" Then
                    Dim _tempSalesRepList As New List(Of SalesRep)
                    WalkSalesRepQueryRs(_tempSalesRepList, gResponse, , True)
                    _tempSalesRep.EditSequence = _tempSalesRepList.First.EditSequence
                    GoTo Letsgoagain
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Store the ListID & xmlString value to our global collection so we can access it outside the class/dll
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gResponse + gResponseQBError))
                ' Counts only the mods that succeeded.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' The result is set to "Updated" before the refresh branch, so the refresh
                    ' path writes the operation field with this value. Unlike AddRecords, nothing
                    ' is deleted first; the writer updates the row when its COUNT lookup finds the
                    ' reply's ListID.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        salesRepList = New List(Of SalesRep)
                        WalkSalesRepQueryRs(salesRepList, gResponse, , True)
                        salesRepList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, salesRepList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                        End If
                    End If
                Else
                    ' As in AddRecords, a rejected mod marks the row "Error" regardless of
                    ' gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesRep. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' Pre-check failure: here the message is carried by _tempCheckResponse, not
                ' _tempResponse, and nothing was sent.
                gRequestXmlList.Add(Tuple.Create(_tempSalesRep.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesRep.ListID, _tempCheckResponse))
                glog.LogEntry(gError, "SalesRep table. ListID: " & _tempSalesRep.ListID & ". Error . " & _tempCheckResponse, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempSalesRep.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _tempCheckResponse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesRep table. ListID:" & _tempSalesRep.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the writer by gDatabaseSchema.DbType, with SQL Server and Azure sharing one writer.
    ''' A DbType that has no case writes nothing and raises no error. Every writer iterates
    ''' salesRepList, so callers fill that list first.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer, Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesRep Response to database. " & ex.Message, gMyName)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts salesRepList into Access through OleDb, one command per record. Each record is
    ''' updated or inserted depending on a COUNT by ListID. A record's exception is logged together
    ''' with the SQL built so far, and the loop moves on to the next record.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _sqlF As String = ""
        Dim _sqlV As String = ""

        ' _tempCount is an Object shared across rows, starting at 0. The COUNT query runs for
        ' every row or for none, because its condition does not change inside the loop. For
        ' example, gAppendData = "del", gTableHasRecords = False and gSupportUserDataField = False
        ' skip the query; _tempCount stays 0, and every record is inserted without a lookup.
        Dim _tempCount As Object = 0
        Dim _sql As String = ""
        Dim _sqlSelect As String = ""

        For Each _tempSalesRep In salesRepList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' gRecordSent is incremented before the write, so RecordEvent reports the position
                ' of the record being sent. The third of ten gives (3, 10), even if that write
                ' then fails.
                gRecordSent = gRecordSent + 1
                _sql = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    _sqlSelect = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(_sqlSelect, oConnAccess)
                    ' If(ListID, "") binds an empty string when ListID is Nothing.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                    _tempCount = commandAccess.ExecuteScalar()
                End If

                If _tempCount > 0 Then
                    _sql = "UPDATE salesrep Set "
                    'Wrap variable in appropriate data types and appends to SQL query if not blank
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' The SET list starts with TimeCreated and every later field starts with a
                        ' comma. When TimeCreated is empty, that leading comma is removed before the
                        ' WHERE is appended. ListID at the head of every INSERT column list, in all
                        ' four providers, must be non-empty for the same reason.
                        If _tempSalesRep.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' parse throws, and the catch below skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sql = _sql & "TimeCreated=@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sql = _sql & ",TimeModified=@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sql = _sql & ",EditSequence=@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sql = _sql & ",Initial=@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sql = _sql & ",IsActive=@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sql = _sql & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sql = _sql & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sql = _sql & ",UserData=@UserData"
                        End If
                        _sql = _sql.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")
                        If _tempSalesRep.ListID <> "" Then
                            ' OleDb binds parameters by position, not by name, so each
                            ' AddWithValue runs in the same order its placeholder is appended.
                            ' @ListID is added last because its placeholder closes the statement
                            ' after every SET item.
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sql = _sql & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    ' Each command is disposed after it runs. gRowsUpdated and gRowsAdded count
                    ' only statements that did not throw.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlF = ""
                    _sqlV = ""
                    ' The column list and the value list grow in step, so each column lines up
                    ' with its placeholder. For example, a record with ListID, Initial and
                    ' IsActive set gives INSERT INTO salesrep ( ListID,Initial,IsActive ) VALUES (
                    ' @ListID,@Initial,@IsActive ).
                    _sql = "INSERT INTO salesrep ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sqlF = _sqlF & "ListID"
                            _sqlV = _sqlV & "@ListID"
                        End If
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sqlF = _sqlF & ",TimeCreated"
                            _sqlV = _sqlV & ",@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sqlF = _sqlF & ",TimeModified"
                            _sqlV = _sqlV & ",@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sqlF = _sqlF & ",EditSequence"
                            _sqlV = _sqlV & ",@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sqlF = _sqlF & ",Initial"
                            _sqlV = _sqlV & ",@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sqlF = _sqlF & ",IsActive"
                            _sqlV = _sqlV & ",@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sqlF = _sqlF & ",SalesRepEntityRef_ListID"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sqlF = _sqlF & ",SalesRepEntityRef_FullName"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sqlF = _sqlF & ",UserData"
                            _sqlV = _sqlV & ",@UserData"
                        End If

                        _sql = _sql & _sqlF & " ) VALUES ( " & _sqlV & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' A failed record still counts in gRecordSent but not in gRowsAdded or
                ' gRowsUpdated. The SQL logged is whatever had been built when the exception was
                ' thrown.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempSalesRep.ListID & ". " & _sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try

        Next

    End Sub

    Private Sub SQLServerPopulate()
        Dim _sqlF As String = ""
        Dim _sqlV As String = ""

        Dim _tempCount As Object = 0
        Dim _sql As String = ""
        Dim _sqlSelect As String = ""

        For Each _tempSalesRep In salesRepList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sql = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Uses the same lookup rule as AccessPopulate: the COUNT runs only when one of the
                ' three flags calls for it, and otherwise the record goes straight to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    _sqlSelect = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(_sqlSelect, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                    _tempCount = commandSQL.ExecuteScalar()
                End If

                If _tempCount > 0 Then
                    _sql = "UPDATE salesrep Set "
                    'Wrap variable in appropriate data types and appends to SQL query if not blank
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sql = _sql & "TimeCreated=@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sql = _sql & ",TimeModified=@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sql = _sql & ",EditSequence=@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sql = _sql & ",Initial=@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sql = _sql & ",IsActive=@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sql = _sql & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sql = _sql & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sql = _sql & ",UserData=@UserData"
                        End If
                        ' Removes the stray comma left when TimeCreated is empty. For example,
                        ' "UPDATE salesrep Set ,Initial=@Initial" becomes "UPDATE salesrep Set
                        ' Initial=@Initial".
                        _sql = _sql.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sql = _sql & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlF = ""
                    _sqlV = ""
                    _sql = "INSERT INTO salesrep ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sqlF = _sqlF & "ListID"
                            _sqlV = _sqlV & "@ListID"
                        End If
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sqlF = _sqlF & ",TimeCreated"
                            _sqlV = _sqlV & ",@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sqlF = _sqlF & ",TimeModified"
                            _sqlV = _sqlV & ",@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sqlF = _sqlF & ",EditSequence"
                            _sqlV = _sqlV & ",@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sqlF = _sqlF & ",Initial"
                            _sqlV = _sqlV & ",@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sqlF = _sqlF & ",IsActive"
                            _sqlV = _sqlV & ",@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sqlF = _sqlF & ",SalesRepEntityRef_ListID"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sqlF = _sqlF & ",SalesRepEntityRef_FullName"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sqlF = _sqlF & ",UserData"
                            _sqlV = _sqlV & ",@UserData"
                        End If
                        ' Assembles the INSERT from the matched column and placeholder lists built
                        ' above.
                        _sql = _sql & _sqlF & " ) VALUES ( " & _sqlV & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Failures are recorded per record under "Populating Sql server db", and the loop
                ' continues with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempSalesRep.ListID & ". " & _sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try

        Next

    End Sub

    Private Sub MySQLServerPopulate()
        Dim _sqlF As String = ""
        Dim _sqlV As String = ""

        Dim _tempCount As Object = 0
        Dim _sql As String = ""
        Dim _sqlSelect As String = ""

        For Each _tempSalesRep In salesRepList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sql = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    _sqlSelect = "SELECT COUNT(*) FROM salesrep WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(_sqlSelect, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_tempSalesRep.ListID, ""))
                    _tempCount = commandMySQL.ExecuteScalar()
                End If

                If _tempCount > 0 Then
                    _sql = "UPDATE salesrep Set "
                    'Wrap variable in appropriate data types and appends to SQL query if not blank
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sql = _sql & "TimeCreated=@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sql = _sql & ",TimeModified=@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sql = _sql & ",EditSequence=@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sql = _sql & ",Initial=@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            ' As in the Access and SQL Server writers, IsActive is converted to
                            ' Boolean before binding, so text other than true or false throws and
                            ' the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sql = _sql & ",IsActive=@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sql = _sql & ",SalesRepEntityRef_ListID=@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sql = _sql & ",SalesRepEntityRef_FullName=@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sql = _sql & ",UserData=@UserData"
                        End If
                        ' Removes the leading comma in the same way as the other writers when
                        ' TimeCreated is empty.
                        _sql = _sql.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sql = _sql & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlF = ""
                    _sqlV = ""
                    _sql = "INSERT INTO salesrep ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempSalesRep.ListID)
                            _sqlF = _sqlF & "ListID"
                            _sqlV = _sqlV & "@ListID"
                        End If
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated))
                            _sqlF = _sqlF & ",TimeCreated"
                            _sqlV = _sqlV & ",@TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified))
                            _sqlF = _sqlF & ",TimeModified"
                            _sqlV = _sqlV & ",@TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempSalesRep.EditSequence)
                            _sqlF = _sqlF & ",EditSequence"
                            _sqlV = _sqlV & ",@EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.AddWithValue("@Initial", _tempSalesRep.Initial)
                            _sqlF = _sqlF & ",Initial"
                            _sqlV = _sqlV & ",@Initial"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempSalesRep.IsActive))
                            _sqlF = _sqlF & ",IsActive"
                            _sqlV = _sqlV & ",@IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID)
                            _sqlF = _sqlF & ",SalesRepEntityRef_ListID"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName)
                            _sqlF = _sqlF & ",SalesRepEntityRef_FullName"
                            _sqlV = _sqlV & ",@SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempSalesRep.UserData)
                            _sqlF = _sqlF & ",UserData"
                            _sqlV = _sqlV & ",@UserData"
                        End If
                        _sql = _sql & _sqlF & " ) VALUES ( " & _sqlV & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Logs the failing ListID and partial SQL, records a NewError, and carries on with
                ' the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempSalesRep.ListID & ". " & _sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same steps as AccessPopulate, through Oracle.ManagedDataAccess. It uses :name placeholders
    ''' and the Initials column, and passes IsActive as text.
    ''' </summary>
    Private Sub OraclePopulate()
        ' OracleCommand binds parameters by position unless BindByName is set, and it is not set
        ' here. Each parameter is therefore added in the order its :name placeholder appears, with
        ' ListID last in the UPDATE.
        Dim _sqlF As String = ""
        Dim _sqlV As String = ""

        Dim _tempCount As Object = 0
        Dim _sql As String = ""
        Dim _sqlSelect As String = ""

        For Each _tempSalesRep In salesRepList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sql = ""

                RaiseEvent StatusEvent("Sending to database: SalesRep")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    _sqlSelect = "SELECT COUNT(*) FROM salesrep WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sqlSelect, oConnOracle)
                    ' The OracleParameter names leave out the colon that the SQL text uses.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(_tempSalesRep.ListID, "")))
                    _tempCount = commandOracle.ExecuteScalar()
                End If

                If _tempCount > 0 Then
                    _sql = "UPDATE salesrep Set "
                    'Wrap variable in appropriate data types and appends to SQL query if not blank
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated)))
                            _sql = _sql & "TimeCreated=:TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified)))
                            _sql = _sql & ",TimeModified=:TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tempSalesRep.EditSequence))
                            _sql = _sql & ",EditSequence=:EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Initials", _tempSalesRep.Initial))
                            _sql = _sql & ",Initials=:Initials"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _tempSalesRep.IsActive))
                            _sql = _sql & ",IsActive=:IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID))
                            _sql = _sql & ",SalesRepEntityRef_ListID=:SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName))
                            _sql = _sql & ",SalesRepEntityRef_FullName=:SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tempSalesRep.UserData))
                            _sql = _sql & ",UserData=:UserData"
                        End If
                        _sql = _sql.Replace("UPDATE salesrep Set ,", "UPDATE salesrep Set ")
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _tempSalesRep.ListID))
                            _sql = _sql & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlF = ""
                    _sqlV = ""
                    _sql = "INSERT INTO salesrep ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _tempSalesRep.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _tempSalesRep.ListID))
                            _sqlF = _sqlF & "ListID"
                            _sqlV = _sqlV & ":ListID"
                        End If
                        If _tempSalesRep.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_tempSalesRep.TimeCreated)))
                            _sqlF = _sqlF & ",TimeCreated"
                            _sqlV = _sqlV & ",:TimeCreated"
                        End If
                        If _tempSalesRep.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_tempSalesRep.TimeModified)))
                            _sqlF = _sqlF & ",TimeModified"
                            _sqlV = _sqlV & ",:TimeModified"
                        End If
                        If _tempSalesRep.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tempSalesRep.EditSequence))
                            _sqlF = _sqlF & ",EditSequence"
                            _sqlV = _sqlV & ",:EditSequence"
                        End If
                        If _tempSalesRep.Initial <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Initials", _tempSalesRep.Initial))
                            _sqlF = _sqlF & ",Initials"
                            _sqlV = _sqlV & ",:Initials"
                        End If
                        If _tempSalesRep.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _tempSalesRep.IsActive))
                            _sqlF = _sqlF & ",IsActive"
                            _sqlV = _sqlV & ",:IsActive"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepEntityRef_ListID", _tempSalesRep.SalesRepEntityRef_ListID))
                            _sqlF = _sqlF & ",SalesRepEntityRef_ListID"
                            _sqlV = _sqlV & ",:SalesRepEntityRef_ListID"
                        End If
                        If _tempSalesRep.SalesRepEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepEntityRef_FullName", _tempSalesRep.SalesRepEntityRef_FullName))
                            _sqlF = _sqlF & ",SalesRepEntityRef_FullName"
                            _sqlV = _sqlV & ",:SalesRepEntityRef_FullName"
                        End If
                        If _tempSalesRep.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tempSalesRep.UserData))
                            _sqlF = _sqlF & ",UserData"
                            _sqlV = _sqlV & ",:UserData"
                        End If
                        ' As in the other writers, the column and value lists are joined into one
                        ' INSERT whose placeholders match the parameter order.
                        _sql = _sql & _sqlF & " ) VALUES ( " & _sqlV & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sql
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Oracle failures are logged with the ListID and partial SQL, and the loop goes on
                ' to the next record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _tempSalesRep.ListID & ". " & _sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try

        Next

    End Sub


    ''' <summary>
    ''' Parses a reply into _SalesRepList. The XML comes from _Response when it is given, otherwise
    ''' from gResponse. The container element is SalesRepAddRs when _AddRs is True, else
    ''' SalesRepModRs when _ModRs is True, else SalesRepQueryRs; _AddRs wins if both are set.
    ''' Records are appended, so callers pass a new list when they want only this reply's records.
    ''' </summary>
    Private Sub WalkSalesRepQueryRs(_SalesRepList As List(Of SalesRep), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            Dim _qbXML As New Xml.XmlDocument
            Dim _responseNodeList As Xml.XmlNodeList

            If _Response <> "" Then
                _qbXML.LoadXml(_Response)
            Else
                _qbXML.LoadXml(gResponse)
            End If

            If _AddRs Then
                _responseNodeList = _qbXML.GetElementsByTagName("SalesRepAddRs")
            ElseIf _ModRs Then
                _responseNodeList = _qbXML.GetElementsByTagName("SalesRepModRs")
            Else
                _responseNodeList = _qbXML.GetElementsByTagName("SalesRepQueryRs")
            End If


            ' When no matching container exists, the list is left as it was. A caller that then
            ' reads First on an empty list throws and ends up in its own catch.
            If _responseNodeList.Count > 0 Then
                ' gResponseNode is set to the first container as a side effect, before the status
                ' check.
                gResponseNode = _responseNodeList.Item(0)

                ' A negative gStatusCode stops the walk with nothing added. A non-numeric
                ' gStatusCode makes Convert.ToInt32 throw, which the catch below logs.
                If Convert.ToInt32(gStatusCode) < 0 Then Return

                ' The XPath starts with //, so it searches from the document root rather than
                ' under gResponseNode, and picks up every SalesRepRet in the reply.
                Dim _SalesRepNodeList As Xml.XmlNodeList = gResponseNode.SelectNodes("//SalesRepRet")

                Dim _loopCounter As Integer
                For _loopCounter = 0 To _SalesRepNodeList.Count - 1
                    Dim _parentNode As Xml.XmlNode
                    _parentNode = _SalesRepNodeList.Item(_loopCounter)

                    ' Each node is walked separately. A node that fails is dropped inside
                    ' WalkSalesRepRet, and the loop keeps going with the next node.
                    WalkSalesRepRet(_parentNode, _SalesRepList)
                Next

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing  SalesRep  Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkSalesRepQueryRs", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds one SalesRep from a SalesRepRet node. Each child element is copied only when present,
    ''' so a missing element leaves that property at its SalesRep default. UserData is never read
    ''' from the XML; callers that need it copy gUserData afterwards.
    ''' </summary>
    Private Sub WalkSalesRepRet(SalesRepRet As Xml.XmlNode, _SalesRepList As List(Of SalesRep))
        Try
            If SalesRepRet Is Nothing Then Return
            Dim _SalesRep As New SalesRep
            With _SalesRep
                If Not SalesRepRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = SalesRepRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not SalesRepRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' Both times pass through DateTimeFromQBToDB, and the populate methods later parse its
                    ' result with Convert.ToDateTime.
                    .TimeCreated = DateTimeFromQBToDB(SalesRepRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If Not SalesRepRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(SalesRepRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If Not SalesRepRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = SalesRepRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not SalesRepRet.SelectSingleNode("./Initial") Is Nothing Then
                    .Initial = SalesRepRet.SelectSingleNode("./Initial").InnerText
                End If
                If Not SalesRepRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = SalesRepRet.SelectSingleNode("./IsActive").InnerText
                End If
                ' The ListID and FullName of the entity reference are read only when the
                ' SalesRepEntityRef element exists, and each is checked on its own.
                If Not SalesRepRet.SelectSingleNode("./SalesRepEntityRef") Is Nothing Then
                    If Not SalesRepRet.SelectSingleNode("./SalesRepEntityRef/ListID") Is Nothing Then
                        .SalesRepEntityRef_ListID = SalesRepRet.SelectSingleNode("./SalesRepEntityRef/ListID").InnerText
                    End If
                    If Not SalesRepRet.SelectSingleNode("./SalesRepEntityRef/FullName") Is Nothing Then
                        .SalesRepEntityRef_FullName = SalesRepRet.SelectSingleNode("./SalesRepEntityRef/FullName").InnerText
                    End If
                End If
            End With
            ' The record is appended only after every field has been read, so an exception partway
            ' through drops the whole record rather than adding a partial one.
            _SalesRepList.Add(_SalesRep)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkSalesRepRet", ex.Message)
        End Try

    End Sub

End Class
