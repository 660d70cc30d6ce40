' Moves workers' comp code records between QuickBooks and a relational database, in both
' directions. Populate and RefreshFromQB send a query to QuickBooks and parse the XML reply
' through WalkWorkersCompCodeQueryRs and WalkWorkersCompCodeRet into workersCompCodeList.
' SendResponseToDatabase then writes that list, and each record's rate history rows, through the
' Access, SQL Server/Azure, MySQL or Oracle routine picked by the configured database type.
' UpdateQB goes the other way: it reads rows flagged for update, add or delete, attaches their
' rate history, and sends each one through ModRecords, AddRecords or DeleteRecords, optionally
' writing the reply back. Almost all state is shared through globals such as gResponse,
' gStatusCode, gStatusMessage, gCancel, the counters and the open connections, so each request
' must be followed by its attribute call before its results are read.
Imports System.Data.SqlClient
Imports Enumerations
Imports System.Data.OleDb
Imports System.Xml
Imports SDKDB10
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Both lists are instance state. Each public entry point replaces one of them at its start, and
''' the private methods read the lists directly instead of taking them as arguments, so calls on one
''' instance must not overlap.
''' </summary>
Public Class WorkersCompCodes


    ''' <summary>
    ''' Records parsed from the latest QuickBooks reply. SendResponseToDatabase and the four
    ''' database routines write exactly what this list holds, so it must be filled before they run.
    ''' AddRecords and ModRecords do this by replacing it with a list built from a single reply.
    ''' </summary>
    Public workersCompCodeList As New List(Of WorkersCompCode)
    ''' <summary>
    ''' Database rows waiting to be pushed to QuickBooks. UpdateQB gathers them in the order update,
    ''' add, delete, then attaches each row's rate history children.
    ''' </summary>
    Public workersCompCodeListToUpd As New List(Of WorkersCompCode)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests, attribute parsing and error records.
    ''' TableNameDB is passed to the database helper calls, while the SQL text built in this class
    ''' spells the same table name out literally.
    ''' </summary>
    Public Const TableNameQB As String = "WorkersCompCode"
    Public Const TableNameDB As String = "workerscompcode"
    ''' <summary>
    ''' Enum form of the table identity. The request calls in this class pass
    ''' qbTableName.WorkersCompCode directly rather than this constant.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.WorkersCompCode
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

#Region "EVENTS AND HANDLERS"

    ''' <summary>
    ''' Progress reporting for callers. StatusEvent carries a readable step, RecordEvent carries
    ''' done/total counts for the current phase, and CancelEvent is raised each time a check of
    ''' gCancel stops the work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

#End Region

#Region "PUBLIC FUNCTIONS"

    ''' <summary>
    ''' This fills the database table with the records queried from QuickBooks
    ''' </summary>
    Public Function Populate() As Boolean
        ' Full load path: count, query, parse, optionally reset the table, then write. It returns
        ' False on cancel, an empty reply, no connection or an exception, and True otherwise,
        ' including when QuickBooks reports nothing to load.
        Try
            glog.LogEntry(gInfo, "Populating WorkersCompCode Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating WorkersCompCode Table.")
            ' Counters and the list are reset first, so the progress events and the write step see
            ' only this run's records.
            gRecordSent = 0
            workersCompCodeList = New List(Of WorkersCompCode)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is polled between stages. When it is set, CancelEvent is raised and False is
            ' returned before anything more is written.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A count request is sent before the full query. gRetCount, compared as text, then
            ' decides whether the query is sent at all.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.WorkersCompCode)

            ' When the count is "0", no query is sent. Control falls through to the status-message
            ' checks below, which then see the message left by the count request.
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.WorkersCompCode)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means the request produced no reply XML. gStatusMessage still
                ' holds the reason, so it is logged before returning False.
                If gResponse = "" Then
                    glog.LogEntry(gError, "WorkersCompCode: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' gStatusCode is tested only after GetAttributes has processed the reply. Status
                ' "0" leads to parsing and writing; any other code drops to the message checks
                ' after this block.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    ' The trace is saved while the full reply is still in gResponse, before it is
                    ' parsed.
                    TracePopulateSave(TableNameQB, "")
                    ' No reply string is passed, so parsing reads gResponse as the query reply.
                    WalkWorkersCompCodeQueryRs(workersCompCodeList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the total reported by RecordEvent during the write.
                    ' gRecordSent is reset again because each write routine increments it once per
                    ' record.
                    gtotalRecord = workersCompCodeList.Count
                    gRecordSent = 0


                    ' In "del" mode, and only while gTableHasRecords is False, the table is
                    ' prepared before writing: it is recreated when gCreateTablesFromScratch is
                    ' set, otherwise it is passed to DeleteRecordFromDB. With any other
                    ' gAppendData value the existing rows stay, and the write routine decides
                    ' between insert and update for each record.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after the table preparation and before the write,
                    ' because the four write routines use the shared connection objects directly.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating WorkersCompCode Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' SendResponseToDatabase catches its own exceptions, so True is returned here
                    ' even if some records failed. Those failures appear only in the log and in
                    ' the NewError records.
                    SendResponseToDatabase()
                    Return True
                End If
            End If
            ' These two messages count as a non-failure. An empty result, or a QuickBooks file
            ' without this feature, still returns True so a batch of table loads can carry on.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gWarning, "WorkersCompCode is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            ' Any other non-zero status is logged only as a warning and still returns True. Only
            ' exceptions and the earlier hard stops return False.
            glog.LogEntry(gWarning, "Could not populate WorkersCompCode Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating WorkersCompCode  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' This updates records in the database that have changed since the last populate. This also adds records added directly to QuickBooks
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' Incremental path: handle deletions first, then query changed records and write them.
        ' Unlike Populate, it returns False whenever nothing was written, including the no-change
        ' case, and it neither prepares the table nor opens the connection itself.
        Try
            glog.LogEntry(gInfo, "Refreshing WorkersCompCode Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing WorkersCompCode Table.")
            gRecordSent = 0
            ' The list is replaced rather than cleared, so nothing left from a previous call is
            ' written again.
            workersCompCodeList = New List(Of WorkersCompCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted-list handling runs before the refresh query because both use the same global
            ' reply and status fields. The refresh request overwrites them, so reversing the order
            ' would parse the wrong reply.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.WorkersCompCode)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "WorkersCompCode: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' The trace is saved before parsing, as TracePopulateSave is in Populate.
                TraceRefreshSave(TableNameQB)
                WalkWorkersCompCodeQueryRs(workersCompCodeList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = workersCompCodeList.Count
                gRecordSent = 0
                ' The write uses the same existence check by ListID as Populate. A changed record
                ' therefore updates its row, and a record added directly in QuickBooks is
                ' inserted.
                SendResponseToDatabase()
                Return True
            End If
            ' Each message branch below only chooses the log level and text; every one of them
            ' returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "WorkersCompCode table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            ' This message starts with the table name, so it can never equal the plain text
            ' compared above, and it gets its own branch.
            If gStatusMessage = "WorkersCompCode table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' A request that QuickBooks did not process is logged as a warning rather than as an
            ' error.
            If gStatusMessage.Contains("The request has not been processed") Then
                glog.LogEntry(gWarning, "Could not refresh WorkersCompCode Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing WorkersCompCode table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing WorkersCompCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted list entries of this type and mirrors them into the database
    ''' under two independent switches. gDeleteDeletedRecordsFromDatabase removes the matching rows,
    ''' and gSendDeletedRecordsToDatabase passes each deletion to SendListDeletedRecordsToDatabase.
    ''' Failures are logged and swallowed, so RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.WorkersCompCode)
            ' GetAttributesListDeleted is the status reader for this request. Only status "0"
            ' leads to WalkListDeletedRetQueryRs and to the two loops over gListDeletedRetList.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' recordFound is read after each DeleteListRecordFromDB call to decide whether
                    ' to log the entry. It starts True and is not reset inside the loop.
                    Dim recordFound As Boolean = True
                    For Each listDeletedRecord As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, listDeletedRecord.ListID, recordFound)
                        If recordFound Then glog.LogEntry(gInfo, listDeletedRecord.PrintData, "ListDeleted", False)
                    Next
                End If
                ' Both switches may be on. In that case the deletions are applied first and
                ' recorded second, both from the same list.
                If gSendDeletedRecordsToDatabase Then
                    For Each listDeletedRecord As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(listDeletedRecord)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB WorkersCompCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' This updates records in QuickBooks that were updated in the database. This also deleted records in QuickBooks that were deleted on the database.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' Push path from the database to QuickBooks. Three reads collect the rows flagged for
        ' update, add and delete, rate history is attached, and each row is dispatched by its
        ' Operation value. Failures in a single row are logged and skipped, and True is returned
        ' unless the run is cancelled or an exception escapes the outer Try.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. WorkersCompCode table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. WorkersCompCode table.")

            gRecordSent = 0
            ' requestID is the request number handed to the add and modify builders. It rises by
            ' one for every row processed, whether or not the row succeeds, so with three rows the
            ' builders see 1, 2 and 3 even if the first row fails.
            Dim requestID As Integer = 1

            ' Both XML lists are reset here. They then receive one entry, tagged with the ListID,
            ' for each add, modify or delete that is attempted.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' The list is rebuilt on each call, so only rows flagged in the database at this
            ' moment are pushed.
            workersCompCodeListToUpd = New List(Of WorkersCompCode)

            'GET ONLY RECORDS MARKED AS UPDATE
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader means there are no rows of that kind, and the step is skipped. Each
            ' reader is closed before the next query reuses dataReaderObject.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _WorkersCompCode As New WorkersCompCode
                    _WorkersCompCode.SetDataFromDB(dataReaderObject)
                    workersCompCodeListToUpd.Add(_WorkersCompCode)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Added rows are appended after updated rows and before deleted rows, which sets the
            ' processing order below.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _WorkersCompCode As New WorkersCompCode
                    _WorkersCompCode.SetDataFromDB(dataReaderObject)
                    workersCompCodeListToUpd.Add(_WorkersCompCode)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _WorkersCompCode As New WorkersCompCode
                    _WorkersCompCode.SetDataFromDB(dataReaderObject)
                    workersCompCodeListToUpd.Add(_WorkersCompCode)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'LOADING CHILD TABLES FOR THE ROWS TO UPDATE
            For Each _WorkersCompCode In workersCompCodeListToUpd

                ' Rate history is loaded by ListID into each parent's rateHistoryList before
                ' anything is sent. The reader is closed before the next parent reuses the shared
                ' variable.
                dataReaderObject = GetDataRecordsByTableChildName("ratehistory", _WorkersCompCode.ListID)
                Do While dataReaderObject.Read
                    Dim _RateHistory As New RateHistory
                    _RateHistory.SetDataFromDB(dataReaderObject)
                    _WorkersCompCode.rateHistoryList.Add(_RateHistory)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The expected totals for the progress events come from the table entry for
            ' gCurrentTableNameDB, not from the size of the list just built.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            ' Each row runs inside its own Try. A failure logs, records a NewError with the
            ' ListID, and moves on to the next row.
            For Each _WorkersCompCode In workersCompCodeListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch. The handlers read them
                    ' from the globals, for error records and for carrying UserData into refreshed
                    ' rows.
                    gIDKEYUpdating = _WorkersCompCode.ListID
                    gUserData = _WorkersCompCode.UserData
                    ' The three Operation tests are separate Ifs. A row whose Operation is none of
                    ' "delete", "add" or "update" is passed over but still uses up a requestID.
                    If _WorkersCompCode.Operation = "delete" Then
                        DeleteRecords(_WorkersCompCode)
                    End If
                    If _WorkersCompCode.Operation = "add" Then
                        AddRecords(_WorkersCompCode, requestID)
                    End If
                    If _WorkersCompCode.Operation = "update" Then
                        ModRecords(_WorkersCompCode, requestID)
                    End If
                    requestID = requestID + 1
                Catch ex As Exception
                    ' The request number still advances on failure, so it keeps matching the row's
                    ' position in the list.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks WorkersCompCode table. ListID:" & _WorkersCompCode.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, _WorkersCompCode.ListID)
                    Continue For
                End Try


                ' Cancellation is checked after each row, so a cancel takes effect before the next
                ' row starts.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' TraceUpdateSave runs once, after every row has added its entries to the request and
            ' response lists.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks WorkersCompCode table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

#End Region


#Region "PRIVATE FUNCTIONS"

#Region "UPDATE"

    ''' <summary>
    ''' Deletes one QuickBooks entry by ListID. On success it counts the deletion and, when
    ''' gRefreshDatabase is set, removes the database row and its rate history. On failure it
    ''' records the error and, if gSetOperationFieldToResult is set, marks the row "Error". In trial
    ''' mode it only logs a warning and returns.
    ''' </summary>
    Private Sub DeleteRecords(_tempWorkersCompCode As WorkersCompCode)
        Try
            ' Trial mode stops deletions before any request is made, and the row's operation field
            ' is left untouched.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteListRecordFromQB(_tempWorkersCompCode.ListID, TableNameQB)
            ' The request XML and the reply, with any QuickBooks error text appended, are logged
            ' against the ListID whatever the outcome.
            gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gResponse & gResponseQBError))
            ' gStatusCode "0" is the only success condition here; unlike the add and modify paths,
            ' gStatusSeverity is not consulted.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                ' RecordEvent reports gRecordDeleted against the expected gRecordDeleteCount.
                ' gRecordDeleted is not reset in this class, so it accumulates across rows.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempWorkersCompCode.ListID, gMyName, False)
                If gRefreshDatabase Then
                    ' The parent row goes first, then its ratehistory children, which are keyed by
                    ' the same ListID.
                    DeleteListRecordFromDB(TableNameDB, _tempWorkersCompCode.ListID, False)
                    DeleteChildRecordFromDB("ratehistory", _tempWorkersCompCode.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempWorkersCompCode.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' The failure is recorded with gIDKEYUpdating, which UpdateQB set to this row's
                ' ListID before dispatch.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: WorkersCompCode. Record: " & _tempWorkersCompCode.ListID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. WorkersCompCode table. ListID:" & _tempWorkersCompCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one database row to QuickBooks as a new entry. CheckBeforeSend_AddRq must return an
    ''' empty string before any XML is built. The header, body and footer are then assembled in that
    ''' order and sent. Each outcome sets gOperationResult and the row's operation field, and a
    ''' successful add with gRefreshDatabase set rebuilds the row from the QuickBooks reply.
    ''' </summary>
    Private Sub AddRecords(_tempWorkersCompCode As WorkersCompCode, _requestID As Integer)
        Try
            Dim checkResult As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            checkResult = ""
            checkResult = _tempWorkersCompCode.CheckBeforeSend_AddRq()
            ' A non-empty check result skips the send. In that case the operation field is marked
            ' "Error" only when gSetOperationFieldToResult is set, while failures after building
            ' or sending mark it regardless of that flag.
            If checkResult = "" Then
                ' Header, body and footer are written into the shared gXmlBuilder, in that order,
                ' before NewSendRequest sends its contents.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) leaves without sending. The record is not counted, and it is marked as a
                ' failed add.
                checkResult = _tempWorkersCompCode.BuildXml_AddRq()
                If checkResult <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, checkResult))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply replaces gResponse. GetAttributesFromAddRs runs before
                ' gResponseQBError and gStatusSeverity are read.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult first takes "Error" or the reply's severity. The success
                ' branches below overwrite it with "Added" before the operation field is set.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gResponse & gResponseQBError))
                ' Success needs both a severity other than "Error" and a non-empty response. Only
                ' a successful add is counted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The database row under its old ListID, and its rate history, are
                        ' removed. The record parsed from the add reply is then written, so the
                        ' row ends up under the ListID QuickBooks returned, and
                        ' SetOperationFieldListID below uses that new ListID.
                        DeleteListRecordFromDB(TableNameDB, _tempWorkersCompCode.ListID, False)
                        DeleteChildRecordFromDB("ratehistory", _tempWorkersCompCode.ListID)
                        workersCompCodeList = New List(Of WorkersCompCode)
                        WalkWorkersCompCodeQueryRs(workersCompCodeList, gResponse, True, False)
                        ' UserData is not part of the QuickBooks reply. The value saved in
                        ' gUserData before dispatch is copied onto the parsed record so the
                        ' rewritten row keeps it.
                        workersCompCodeList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, workersCompCodeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the operation field is touched only when
                        ' gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                        End If
                    End If
                Else
                    ' An add that returned Error severity or an empty reply always marks the row
                    ' "Error", whatever gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: WorkersCompCode. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The request list gets whatever gXmlBuilder currently holds, paired with the
                ' check message as the response, so the log shows why nothing was sent.
                gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, checkResult))
                glog.LogEntry(gError, "WorkersCompCode table. ListID: " & _tempWorkersCompCode.ListID & ". Error . " & checkResult, gMyName, False)
                NewError(TableNameQB, "AddRecords", checkResult, gIDKEYUpdating)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                End If
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. WorkersCompCode table. ListID:" & _tempWorkersCompCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one database row to QuickBooks as a modification. It uses the same check, build, send
    ''' and refresh steps as AddRecords, plus one addition: a reply status of "3200" triggers a
    ''' resend inside the Do loop.
    ''' </summary>
    Private Sub ModRecords(_tempWorkersCompCode As WorkersCompCode, _requestID As Integer)
        Try
            Dim checkResult As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            checkResult = ""
            ' CheckBeforeSend_ModRq validates the row before anything is built; an empty string
            ' means it passed.
            checkResult = _tempWorkersCompCode.CheckBeforeSend_ModRq()
            If checkResult = "" Then
                Do
                    ' Header, body and footer are all rebuilt on every pass, so a resend uses the
                    ' EditSequence copied in at the end of the previous pass.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                    ' error) leaves without sending, and the record is marked as a failed modify.
                    checkResult = _tempWorkersCompCode.BuildXml_ModRq()
                    If checkResult <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, checkResult))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Any status other than "3200", success or failure, ends the loop and is
                    ' handled by the checks below.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    'the edit sequence is out of date: take the current one and send again
                    Dim currentList As New List(Of WorkersCompCode)
                    ' The modify reply is parsed as a Mod response, and only its EditSequence is
                    ' copied. The rest of the record is resent unchanged.
                    WalkWorkersCompCodeQueryRs(currentList, gResponse, False, True)
                    _tempWorkersCompCode.EditSequence = currentList.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the final attempt's request and reply are logged. Earlier "3200" attempts
                ' are not added to either list.
                gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gResponse & gResponseQBError))
                ' Only a modification that succeeded is counted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' gOperationResult is set to "Updated" before the refresh branch, so
                    ' SetOperationFieldListID in that branch writes "Updated".
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        ' Unlike AddRecords, no database rows are deleted first. The parsed reply
                        ' record is written through SendResponseToDatabase, whose existence check
                        ' by ListID decides between updating the row and inserting it.
                        workersCompCodeList = New List(Of WorkersCompCode)
                        WalkWorkersCompCodeQueryRs(workersCompCodeList, gResponse, False, True)
                        workersCompCodeList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, workersCompCodeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                        End If
                    End If
                Else
                    ' As in AddRecords, a failed send always marks the row "Error"; only a failed
                    ' pre-send check depends on gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: WorkersCompCode. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempWorkersCompCode.ListID, checkResult))
                glog.LogEntry(gError, "WorkersCompCode table. ListID: " & _tempWorkersCompCode.ListID & ". Error . " & checkResult, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempWorkersCompCode.ListID)
                End If
                NewError(TableNameQB, "ModRecords", checkResult, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. WorkersCompCode table. ListID:" & _tempWorkersCompCode.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "POPULATE"


    ''' <summary>
    ''' This method walks the response from QuickBooks
    ''' </summary>
    ''' <param name="_WorkersCompCodeList">This is the list of records that will be sent to the database as insert/update or delete</param>
    ''' <param name="_Response">Use this if you want to pass the response or bypass the response from Quickbooks. This is used when running on Update mode</param>
    ''' <param name="_AddRs">True if this is coming from an Add QuickBooks response</param>
    ''' <param name="_ModRs">True if this is coming from a Mod QuickBooks response</param>
    Private Sub WalkWorkersCompCodeQueryRs(_WorkersCompCodeList As List(Of WorkersCompCode), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Parses a reply into records appended to the list passed in. With no _Response it reads
        ' gResponse. The element searched for is the Add, Mod or Query response wrapper, and
        ' _AddRs takes precedence over _ModRs. Parse errors are logged and swallowed, so the list
        ' may hold only the records read before the failure.
        Try
            Dim xWorkersCompCode As New XmlDocument
            If _Response <> "" Then
                ' XmlDocument.LoadXml throws on malformed text, and the catch below logs this as a
                ' parse error.
                xWorkersCompCode.LoadXml(_Response)
            Else
                xWorkersCompCode.LoadXml(gResponse)
            End If



            Dim xWorkersCompCodeNodeList As XmlNodeList
            ' The tag must match the reply type. Searching for QueryRs in an add reply, for
            ' instance, finds no wrapper and adds nothing, without raising an error.
            If _AddRs = True Then
                xWorkersCompCodeNodeList = xWorkersCompCode.GetElementsByTagName("WorkersCompCodeAddRs")
            Else
                If _ModRs = True Then
                    xWorkersCompCodeNodeList = xWorkersCompCode.GetElementsByTagName("WorkersCompCodeModRs")
                Else
                    xWorkersCompCodeNodeList = xWorkersCompCode.GetElementsByTagName("WorkersCompCodeQueryRs")
                End If

            End If

            'read the list. if the list count >0 then there is data. make sure you read the statuscode>=0
            If xWorkersCompCodeNodeList.Count > 0 Then
                ' The first wrapper found becomes the shared gResponseNode. Parsing stops without
                ' adding anything when gStatusCode parses below zero, and Integer.Parse throws,
                ' which is caught below, if gStatusCode is not a number.
                gResponseNode = xWorkersCompCodeNodeList.Item(0)

                If Integer.Parse(gStatusCode) < 0 Then
                    Exit Sub
                End If

                'get all WorkersCompCode from the list
                Dim xWorkersCompCodeRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//WorkersCompCodeRet")
                ' The leading // in the XPath searches the whole loaded document, not just the
                ' subtree under gResponseNode, so every WorkersCompCodeRet in the reply is walked
                ' in document order.
                Dim i As Integer
                For i = 0 To xWorkersCompCodeRetNodeList.Count - 1
                    Dim xWorkersCompCodeNode As XmlNode = xWorkersCompCodeRetNodeList.Item(i)
                    WalkWorkersCompCodeRet(xWorkersCompCodeNode, _WorkersCompCodeList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing WorkersCompCode Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkWorkersCompCodeQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' This method walks inside the response to get all records in WorkersCompCodes
    ''' </summary>
    ''' <param name="WorkersCompCodeRet"></param>
    ''' <param name="_WorkersCompCodeList">This is the new record for the _WorkersCompCodeList</param>
    Private Sub WalkWorkersCompCodeRet(WorkersCompCodeRet As XmlNode, _WorkersCompCodeList As List(Of WorkersCompCode))
        ' Builds one WorkersCompCode from a Ret node and appends it to the list. Each child
        ' element is optional: a missing one leaves that property as a new WorkersCompCode has it,
        ' and InnerText is copied as text. A Nothing node adds nothing, and an exception drops the
        ' record being built.
        Try
            If WorkersCompCodeRet Is Nothing Then
                Exit Sub
            End If

            'instantiate the class to collect the data
            Dim newWorkersCompCode As New WorkersCompCode

            'pass the "root" for this object
            With newWorkersCompCode
                'get all the fields
                If WorkersCompCodeRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = WorkersCompCodeRet.SelectSingleNode("./ListID").InnerText 'Identification
                ' Only TimeCreated and TimeModified go through DateTimeFromQBToDB. The other dates and rates
                ' are kept as text and converted when written to the database.
                If WorkersCompCodeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(WorkersCompCodeRet.SelectSingleNode("./TimeCreated").InnerText) 'IdKeys
                If WorkersCompCodeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(WorkersCompCodeRet.SelectSingleNode("./TimeModified").InnerText) 'IdKeys
                ' EditSequence is kept so that a later modify can send the current value.
                If WorkersCompCodeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = WorkersCompCodeRet.SelectSingleNode("./EditSequence").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = WorkersCompCodeRet.SelectSingleNode("./Name").InnerText 'Name
                ' IsActive stays as the reply's text; the write routines turn it into a Boolean
                ' with Convert.ToBoolean.
                If WorkersCompCodeRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = WorkersCompCodeRet.SelectSingleNode("./IsActive").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = WorkersCompCodeRet.SelectSingleNode("./Desc").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./CurrentRate") IsNot Nothing Then .CurrentRate = WorkersCompCodeRet.SelectSingleNode("./CurrentRate").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./CurrentEffectiveDate") IsNot Nothing Then .CurrentEffectiveDate = WorkersCompCodeRet.SelectSingleNode("./CurrentEffectiveDate").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./NextRate") IsNot Nothing Then .NextRate = WorkersCompCodeRet.SelectSingleNode("./NextRate").InnerText
                If WorkersCompCodeRet.SelectSingleNode("./NextEffectiveDate") IsNot Nothing Then .NextEffectiveDate = WorkersCompCodeRet.SelectSingleNode("./NextEffectiveDate").InnerText

                'set the parent of the child

                'check for multiple entries in the child

                Dim xNodeList = WorkersCompCodeRet.SelectNodes("./RateHistory")
                ' RateHistory entries become child records. ListID is assigned above, before this
                ' loop, because each child copies it into PARENT_IDKEY.
                If xNodeList IsNot Nothing Then
                    Dim counter As Integer = 0
                    Dim xRateHistory As RateHistory
                    For counter = 0 To xNodeList.Count - 1
                        xRateHistory = New RateHistory
                        Dim xNode As XmlNode = xNodeList.Item(counter)
                        With xRateHistory
                            If xNode.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = xNode.SelectSingleNode("./Rate").InnerText
                            If xNode.SelectSingleNode("./EffectiveDate") IsNot Nothing Then .EffectiveDate = xNode.SelectSingleNode("./EffectiveDate").InnerText
                        End With
                        ' An entry with neither Rate nor EffectiveDate is skipped, but SeqNum
                        ' still comes from the loop position. With three entries where the second
                        ' is empty, the two kept entries get SeqNum 1 and 3.
                        If (xRateHistory.Rate = "") And (xRateHistory.EffectiveDate = "") Then Continue For
                        xRateHistory.PARENT_IDKEY = (.ListID)
                        xRateHistory.SeqNum = counter + 1
                        .rateHistoryList.Add(xRateHistory)
                    Next
                End If
            End With

            'add the new record
            _WorkersCompCodeList.Add(newWorkersCompCode)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkWorkersCompCodeRet", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "SEND RESPONSE TO DATABASE FUNCTIONS"
    ''' <summary>
    ''' Sends workersCompCodeList to the routine for gDatabaseSchema.DbType. SQL Server and Azure
    ''' share one routine, and a type not listed writes nothing. An exception that escapes a routine
    ''' is logged here but not passed to NewError, and the caller still treats the write as done.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending WorkersCompCode Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes workersCompCodeList to an Access database over oConnAccess, one record at a time.
    ''' Each record gets an existence check by ListID, then an UPDATE or INSERT whose column list
    ''' holds only the non-empty fields. A failing record is logged with the SQL built so far and
    ''' skipped. If gSupportSubTablesPopulate is set, a second pass replaces each record's rate
    ''' history rows.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sSQLCmd As String = ""
        Dim sInsert As String = ""
        Dim sInsertKey As String = ""
        Dim sInsertVal As String = ""
        ' nCount stays 0 when the existence check is skipped, so every record then takes the
        ' INSERT branch.
        Dim nCount As Object = 0

        For Each aWorkersCompCode As WorkersCompCode In workersCompCodeList
            Try

                ' Cancellation is checked before any counter moves, so the progress counts cover
                ' only the records actually attempted.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sInsert = ""
                RaiseEvent StatusEvent("Sending to database: WorkersCompCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'VERIFY WHETHER THIS RECORD ALREADY EXISTS IN THE DB


                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The check runs when user data is supported, when gAppendData is empty, or
                    ' when the table already had rows. In "del" mode against an empty table it is
                    ' skipped, and every record is inserted.
                    sSQLCmd = "SELECT COUNT(*) FROM workerscompcode WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sSQLCmd, oConnAccess)
                    ' If(x, "") substitutes an empty string only when ListID is Nothing.
                    commandAccess.Parameters.AddWithValue("@ListID", If(aWorkersCompCode.ListID, ""))
                    nCount = commandAccess.ExecuteScalar()
                End If


                ' nCount is an Object compared with 0, so the comparison is late-bound on whatever
                ' ExecuteScalar returned. Any positive count means the row exists and takes the
                ' UPDATE branch.
                If nCount > 0 Then

                    'THERE IS DATA IN THE TABLE SO DO UPDATE STATEMENTS

                    sInsert = "UPDATE workerscompcode Set "

                    ' OleDb binds Access parameters by position, not by name. The AddWithValue
                    ' calls must therefore stay in the same order as the placeholders in the SQL
                    ' text: the SET columns in field order, then ListID for the WHERE.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Empty fields are left out of the SET list, so an empty value never
                        ' clears a column and the stored value remains.
                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            ' It is the only SET clause without a leading comma. When TimeCreated
                            ' is empty, the comma left after "Set" is removed before the WHERE.
                            sInsert += "TimeCreated =@TimeCreated"
                        End If
                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsert += ",TimeModified=@TimeModified"
                        End If
                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsert += ",EditSequence=@EditSequence"
                        End If
                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (aWorkersCompCode.Name))
                            sInsert += ",Name=@Name"
                        End If
                        If aWorkersCompCode.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws, and the catch below skips the whole record.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsert += ",IsActive=@IsActive"
                        End If
                        If aWorkersCompCode.Desc <> "" Then
                            ' DESC is an SQL keyword, hence the bracketed [Desc] column; the
                            ' parameter goes by a different name, @FooDesc.
                            .Parameters.AddWithValue("@FooDesc", aWorkersCompCode.Desc)
                            sInsert += ",[Desc]=@FooDesc"
                        End If
                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsert += ",CurrentRate=@CurrentRate"
                        End If
                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsert += ",CurrentEffectiveDate=@CurrentEffectiveDate"
                        End If
                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate))
                            sInsert += ",NextRate=@NextRate"
                        End If
                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate))
                            sInsert += ",NextEffectiveDate=@NextEffectiveDate"
                        End If
                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsert += ",UserData=@UserData"
                        End If
                        ' Worked example: with only TimeModified and Name set, the text "UPDATE
                        ' workerscompcode Set ,TimeModified=@TimeModified,Name=@Name" becomes
                        ' "UPDATE workerscompcode Set TimeModified=@TimeModified,Name=@Name".
                        sInsert = sInsert.Replace("UPDATE workerscompcode Set ,", "UPDATE workerscompcode Set ")
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsert += " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' gRowsUpdated and gRowsAdded count successful statements. This class only
                    ' ever increments them.
                    gRowsUpdated = gRowsUpdated + 1

                Else

                    'THERE IS NO DATA IN THE TABLE. DO INSERT STATEMENTS
                    sInsertKey = ""
                    sInsertVal = ""
                    ' In the insert branch, ListID opens the column list without a comma and every
                    ' later column adds a leading one. For a record with ListID, Name and IsActive
                    ' the result is "INSERT INTO workerscompcode ( ListID,Name,IsActive ) VALUES (
                    ' @ListID,@Name,@IsActive )".
                    sInsert = "INSERT INTO workerscompcode ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsertKey += "ListID"
                            sInsertVal += "@ListID"
                        End If

                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            sInsertKey += ",TimeCreated"
                            sInsertVal += ",@TimeCreated"
                        End If

                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsertKey += ",TimeModified"
                            sInsertVal += ",@TimeModified"
                        End If

                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsertKey += ",EditSequence"
                            sInsertVal += ",@EditSequence"
                        End If

                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", aWorkersCompCode.Name)
                            sInsertKey += ",Name"
                            sInsertVal += ",@Name"
                        End If

                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsertKey += ",IsActive"
                            sInsertVal += ",@IsActive"
                        End If

                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", aWorkersCompCode.Desc)
                            sInsertKey += ",[Desc]"
                            sInsertVal += ",@FooDesc"
                        End If

                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsertKey += ",CurrentRate"
                            sInsertVal += ",@CurrentRate"
                        End If

                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsertKey += ",CurrentEffectiveDate"
                            sInsertVal += ",@CurrentEffectiveDate"
                        End If

                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate))
                            sInsertKey += ",NextRate"
                            sInsertVal += ",@NextRate"
                        End If

                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate))
                            sInsertKey += ",NextEffectiveDate"
                            sInsertVal += ",@NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsertKey += ",UserData"
                            sInsertVal += ",@UserData"
                        End If

                        sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1

                End If


            Catch ex As Exception
                ' The logged text includes sInsert so the failing statement can be seen. Continue
                ' For moves to the next record and leaves earlier writes in place.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & aWorkersCompCode.ListID & ". " + sInsert & " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, aWorkersCompCode.ListID)
                Continue For
            End Try
        Next

        ' Rate history is written in a separate pass after all the parents, whether or not each
        ' parent's own statement succeeded.
        If gSupportSubTablesPopulate Then
            For Each aWorkersCompCode In workersCompCodeList

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'DELETES for rateHistory
                DeleteChildRecordFromDB("ratehistory", aWorkersCompCode.ListID)
                ' All of this parent's ratehistory rows are deleted by ListID just above, and the
                ' current list is inserted fresh, so the child table mirrors the latest reply
                ' rather than merging with older rows.
                RaiseEvent StatusEvent("Sending to database: RateHistory")
                Dim lineCounter As Int64 = 0
                ' totalChars is the child count used as the RecordEvent total. lineCounter counts
                ' every entry, including ones skipped below.
                Dim totalChars As Int64 = aWorkersCompCode.rateHistoryList.Count

                For Each aRateHistory As RateHistory In aWorkersCompCode.rateHistoryList
                    Try
                        lineCounter += 1
                        RaiseEvent RecordEvent(lineCounter, totalChars)
                        sInsert = ""
                        sInsertKey = ""
                        sInsertVal = ""
                        sInsert = "INSERT INTO ratehistory ( "
                        ' separator records whether a column is already in the list. Rate sets it,
                        ' so EffectiveDate gets a comma only when Rate was written. With only
                        ' EffectiveDate the text starts "INSERT INTO ratehistory (
                        ' EffectiveDate,PARENT_IDKEY,SeqNum".
                        Dim separator As String = ""
                        commandAccess = New OleDbCommand
                        With commandAccess
                            .Parameters.Clear()

                            If aRateHistory.Rate <> "" Then
                                .Parameters.AddWithValue("@Rate", Convert.ToDecimal(aRateHistory.Rate))
                                sInsertKey += "Rate"
                                sInsertVal += "@Rate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.EffectiveDate <> "" Then
                                .Parameters.AddWithValue("@EffectiveDate", Convert.ToDateTime(aRateHistory.EffectiveDate))
                                sInsertKey += separator + "EffectiveDate"
                                sInsertVal += separator + "@EffectiveDate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            ' The same empty-entry rule as in WalkWorkersCompCodeRet applies here,
                            ' before PARENT_IDKEY and SeqNum are added to the statement.
                            If aRateHistory.Rate = "" And aRateHistory.EffectiveDate = "" Then
                                Continue For
                            End If

                            If aRateHistory.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", (aRateHistory.PARENT_IDKEY))
                                sInsertKey += ",PARENT_IDKEY"
                                sInsertVal += ",@PARENT_IDKEY"
                            End If
                            ' A SeqNum of -1 leaves the column out; any other value is sent as
                            ' text.
                            If aRateHistory.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", aRateHistory.SeqNum.ToString)
                                sInsertKey += ",SeqNum"
                                sInsertVal += ",@SeqNum"
                            End If
                            sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = sInsert
                        End With

                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Access db. PARENT_IDKEY:" & aRateHistory.PARENT_IDKEY & ". " + sInsert & " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                        Continue For
                    End Try
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' The same record-by-record write as AccessPopulate, over oConnSQL with SqlCommand, used for
    ''' both SQL Server and Azure. SqlClient matches @-named parameters by name, so here the order
    ''' of the AddWithValue calls is not what binds them.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sSQLCmd As String = ""
        Dim sInsert As String = ""
        Dim sInsertKey As String = ""
        Dim sInsertVal As String = ""
        Dim nCount As Object = 0

        For Each aWorkersCompCode As WorkersCompCode In workersCompCodeList
            Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sInsert = ""
                RaiseEvent StatusEvent("Sending to database: WorkersCompCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'VERIFY WHETHER THIS RECORD ALREADY EXISTS IN THE DB

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The existence check uses the same conditions as the Access routine, and the
                    ' insert-or-update choice follows from its count.
                    sSQLCmd = "SELECT COUNT(*) FROM workerscompcode WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sSQLCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(aWorkersCompCode.ListID, ""))
                    nCount = commandSQL.ExecuteScalar()
                End If

                If nCount > 0 Then

                    'THERE IS DATA IN THE TABLE SO DO UPDATE STATEMENTS
                    sInsert = "UPDATE workerscompcode Set "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause without a leading comma. When it is
                        ' empty, the comma left after "Set" is removed before the WHERE.
                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            sInsert += "TimeCreated =@TimeCreated"
                        End If
                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsert += ",TimeModified=@TimeModified"
                        End If
                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsert += ",EditSequence=@EditSequence"
                        End If
                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (aWorkersCompCode.Name))
                            sInsert += ",Name=@Name"
                        End If
                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsert += ",IsActive=@IsActive"
                        End If
                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", aWorkersCompCode.Desc)
                            sInsert += ",[Desc]=@FooDesc"
                        End If
                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsert += ",CurrentRate=@CurrentRate"
                        End If
                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsert += ",CurrentEffectiveDate=@CurrentEffectiveDate"
                        End If
                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate))
                            sInsert += ",NextRate=@NextRate"
                        End If
                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate))
                            sInsert += ",NextEffectiveDate=@NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsert += ",UserData=@UserData"
                        End If

                        ' With only EditSequence and UserData set, the text "UPDATE
                        ' workerscompcode Set ,EditSequence=@EditSequence,UserData=@UserData"
                        ' loses the comma after Set before the WHERE is appended.
                        sInsert = sInsert.Replace("UPDATE workerscompcode Set ,", "UPDATE workerscompcode Set ")
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsert += " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1

                Else

                    'THERE IS NO DATA IN THE TABLE. DO INSERT STATEMENTS

                    sInsertKey = ""
                    sInsertVal = ""

                    sInsert = "INSERT INTO workerscompcode ( "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsertKey += "ListID"
                            sInsertVal += "@ListID"
                        End If

                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            sInsertKey += ",TimeCreated"
                            sInsertVal += ",@TimeCreated"
                        End If

                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsertKey += ",TimeModified"
                            sInsertVal += ",@TimeModified"
                        End If

                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsertKey += ",EditSequence"
                            sInsertVal += ",@EditSequence"
                        End If

                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", aWorkersCompCode.Name)
                            sInsertKey += ",Name"
                            sInsertVal += ",@Name"
                        End If

                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsertKey += ",IsActive"
                            sInsertVal += ",@IsActive"
                        End If

                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", aWorkersCompCode.Desc)
                            sInsertKey += ",[Desc]"
                            sInsertVal += ",@FooDesc"
                        End If

                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsertKey += ",CurrentRate"
                            sInsertVal += ",@CurrentRate"
                        End If

                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsertKey += ",CurrentEffectiveDate"
                            sInsertVal += ",@CurrentEffectiveDate"
                        End If

                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate))
                            sInsertKey += ",NextRate"
                            sInsertVal += ",@NextRate"
                        End If

                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate))
                            sInsertKey += ",NextEffectiveDate"
                            sInsertVal += ",@NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsertKey += ",UserData"
                            sInsertVal += ",@UserData"
                        End If

                        sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1

                End If


            Catch ex As Exception
                ' A failure in the parent pass passes the ListID to NewError, while the child pass
                ' below passes an empty ID and logs the PARENT_IDKEY instead.
                glog.LogEntry(gError, "Error Populating SQL db. ListID:" & aWorkersCompCode.ListID & ". " + sInsert + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating SQL", ex.Message, aWorkersCompCode.ListID)
                Continue For
            End Try
        Next

        ' A cancel during this pass leaves all the parents written, with only some of their rate
        ' history replaced.
        If gSupportSubTablesPopulate Then
            For Each aWorkersCompCode In workersCompCodeList

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'DELETES for rateHistory
                DeleteChildRecordFromDB("ratehistory", aWorkersCompCode.ListID)
                RaiseEvent StatusEvent("Sending to database: RateHistory")
                Dim lineCounter As Int64 = 0
                Dim totalChars As Int64 = aWorkersCompCode.rateHistoryList.Count

                For Each aRateHistory As RateHistory In aWorkersCompCode.rateHistoryList
                    Try
                        lineCounter += 1
                        RaiseEvent RecordEvent(lineCounter, totalChars)
                        sInsert = ""
                        sInsertKey = ""
                        sInsertVal = ""
                        sInsert = "INSERT INTO ratehistory ( "
                        Dim separator As String = ""
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            If aRateHistory.Rate <> "" Then
                                .Parameters.AddWithValue("@Rate", Convert.ToDecimal(aRateHistory.Rate))
                                sInsertKey += "Rate"
                                sInsertVal += "@Rate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.EffectiveDate <> "" Then
                                .Parameters.AddWithValue("@EffectiveDate", Convert.ToDateTime(aRateHistory.EffectiveDate))
                                sInsertKey += separator + "EffectiveDate"
                                sInsertVal += separator + "@EffectiveDate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.Rate = "" And aRateHistory.EffectiveDate = "" Then
                                Continue For
                            End If

                            If aRateHistory.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", (aRateHistory.PARENT_IDKEY))
                                sInsertKey += ",PARENT_IDKEY"
                                sInsertVal += ",@PARENT_IDKEY"
                            End If
                            If aRateHistory.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", aRateHistory.SeqNum.ToString)
                                sInsertKey += ",SeqNum"
                                sInsertVal += ",@SeqNum"
                            End If
                            sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = sInsert
                        End With

                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating SQL db. PARENT_IDKEY:" & aRateHistory.PARENT_IDKEY & ". " + sInsert & " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating SQL", ex.Message, "")
                        Continue For
                    End Try
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' MySQL variant of the same write, over oConnMySQL with MySqlCommand and @-named parameters.
    ''' The description field goes to a column named Description here instead of [Desc].
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sSQLCmd As String = ""
        Dim sInsert As String = ""
        Dim sInsertKey As String = ""
        Dim sInsertVal As String = ""
        Dim nCount As Object = 0

        For Each aWorkersCompCode As WorkersCompCode In workersCompCodeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sInsert = ""
                RaiseEvent StatusEvent("Sending to database: WorkersCompCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'VERIFY WHETHER THIS RECORD ALREADY EXISTS IN THE DB

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sSQLCmd = "SELECT COUNT(*) FROM workerscompcode WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSQLCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(aWorkersCompCode.ListID, ""))
                    nCount = commandMySQL.ExecuteScalar()
                End If


                If nCount > 0 Then

                    'THERE IS DATA IN THE TABLE SO DO UPDATE STATEMENTS
                    sInsert = "UPDATE workerscompcode Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause without a leading comma. When it is
                        ' empty, the comma left after "Set" is removed before the WHERE.
                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            sInsert += "TimeCreated =@TimeCreated"
                        End If
                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsert += ",TimeModified=@TimeModified"
                        End If
                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsert += ",EditSequence=@EditSequence"
                        End If
                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (aWorkersCompCode.Name))
                            sInsert += ",Name=@Name"
                        End If
                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsert += ",IsActive=@IsActive"
                        End If
                        If aWorkersCompCode.Desc <> "" Then
                            ' Description is used directly as the column name, so no bracket
                            ' quoting appears in this routine's SQL.
                            .Parameters.AddWithValue("@Description", aWorkersCompCode.Desc)
                            sInsert += ",Description=@Description"
                        End If
                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsert += ",CurrentRate=@CurrentRate"
                        End If
                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsert += ",CurrentEffectiveDate=@CurrentEffectiveDate"
                        End If
                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate))
                            sInsert += ",NextRate=@NextRate"
                        End If
                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate))
                            sInsert += ",NextEffectiveDate=@NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsert += ",UserData=@UserData"
                        End If

                        sInsert = sInsert.Replace("UPDATE workerscompcode Set ,", "UPDATE workerscompcode Set ")
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsert += " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1

                Else

                    'THERE IS NO DATA IN THE TABLE. DO INSERT STATEMENTS

                    sInsertKey = ""
                    sInsertVal = ""

                    sInsert = "INSERT INTO workerscompcode ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' The insert column list follows the same order as the other routines,
                        ' ListID first, so a ListID-only record gives "INSERT INTO workerscompcode
                        ' ( ListID ) VALUES ( @ListID )".
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", aWorkersCompCode.ListID)
                            sInsertKey += "ListID"
                            sInsertVal += "@ListID"
                        End If

                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated))
                            sInsertKey += ",TimeCreated"
                            sInsertVal += ",@TimeCreated"
                        End If

                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified))
                            sInsertKey += ",TimeModified"
                            sInsertVal += ",@TimeModified"
                        End If

                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", aWorkersCompCode.EditSequence)
                            sInsertKey += ",EditSequence"
                            sInsertVal += ",@EditSequence"
                        End If

                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.AddWithValue("@Name", aWorkersCompCode.Name)
                            sInsertKey += ",Name"
                            sInsertVal += ",@Name"
                        End If

                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive))
                            sInsertKey += ",IsActive"
                            sInsertVal += ",@IsActive"
                        End If

                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", aWorkersCompCode.Desc)
                            sInsertKey += ",Description"
                            sInsertVal += ",@Description"
                        End If

                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.AddWithValue("@CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate))
                            sInsertKey += ",CurrentRate"
                            sInsertVal += ",@CurrentRate"
                        End If

                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate))
                            sInsertKey += ",CurrentEffectiveDate"
                            sInsertVal += ",@CurrentEffectiveDate"
                        End If

                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.AddWithValue("@NextRate", aWorkersCompCode.NextRate)
                            sInsertKey += ",NextRate"
                            sInsertVal += ",@NextRate"
                        End If

                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.AddWithValue("@NextEffectiveDate", aWorkersCompCode.NextEffectiveDate)
                            sInsertKey += ",NextEffectiveDate"
                            sInsertVal += ",@NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", aWorkersCompCode.UserData)
                            sInsertKey += ",UserData"
                            sInsertVal += ",@UserData"
                        End If

                        sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1

                End If


            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySql db. ListID:" & aWorkersCompCode.ListID & ". " + sInsert + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySql", ex.Message, aWorkersCompCode.ListID)
                Continue For
            End Try
        Next

        ' The child pass matches the other routines: delete by parent ListID, then insert each
        ' non-empty entry with its PARENT_IDKEY and SeqNum.
        If gSupportSubTablesPopulate Then
            For Each aWorkersCompCode In workersCompCodeList

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                'DELETES for rateHistory
                DeleteChildRecordFromDB("ratehistory", aWorkersCompCode.ListID)
                RaiseEvent StatusEvent("Sending to database: RateHistory")
                Dim lineCounter As Int64 = 0
                Dim totalChars As Int64 = aWorkersCompCode.rateHistoryList.Count

                For Each aRateHistory As RateHistory In aWorkersCompCode.rateHistoryList
                    Try
                        lineCounter += 1
                        RaiseEvent RecordEvent(lineCounter, totalChars)
                        sInsert = ""
                        sInsertKey = ""
                        sInsertVal = ""
                        sInsert = "INSERT INTO ratehistory ( "
                        Dim separator As String = ""
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                        With commandMySQL
                            .Parameters.Clear()

                            If aRateHistory.Rate <> "" Then
                                .Parameters.AddWithValue("@Rate", Convert.ToDecimal(aRateHistory.Rate))
                                sInsertKey += "Rate"
                                sInsertVal += "@Rate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.EffectiveDate <> "" Then
                                .Parameters.AddWithValue("@EffectiveDate", Convert.ToDateTime(aRateHistory.EffectiveDate))
                                sInsertKey += separator + "EffectiveDate"
                                sInsertVal += separator + "@EffectiveDate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.Rate = "" And aRateHistory.EffectiveDate = "" Then
                                Continue For
                            End If

                            If aRateHistory.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", (aRateHistory.PARENT_IDKEY))
                                sInsertKey += ",PARENT_IDKEY"
                                sInsertVal += ",@PARENT_IDKEY"
                            End If
                            If aRateHistory.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", aRateHistory.SeqNum.ToString)
                                sInsertKey += ",SeqNum"
                                sInsertVal += ",@SeqNum"
                            End If
                            sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = sInsert
                        End With

                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySql db. PARENT_IDKEY:" & aRateHistory.PARENT_IDKEY & ". " + sInsert + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySql", ex.Message, "")
                        Continue For
                    End Try
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Oracle variant, over oConnOracle. Placeholders are written with a colon (:Name) while
    ''' OracleParameter names are given without it, and, as in the MySQL routine, the description
    ''' field maps to a Description column.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sSQLCmd As String = ""
        Dim sInsert As String = ""
        Dim sInsertKey As String = ""
        Dim sInsertVal As String = ""
        Dim nCount As Object = 0

        For Each aWorkersCompCode As WorkersCompCode In workersCompCodeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                gRecordSent = gRecordSent + 1
                sInsert = ""
                RaiseEvent StatusEvent("Sending to database: WorkersCompCode")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'VERIFY WHETHER THIS RECORD ALREADY EXISTS IN THE DB

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The existence check binds a single parameter, so placeholder order plays no
                    ' part in this statement.
                    sSQLCmd = "SELECT COUNT(*) FROM workerscompcode WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sSQLCmd, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(aWorkersCompCode.ListID, "")))
                    nCount = commandOracle.ExecuteScalar()
                End If


                If nCount > 0 Then

                    'THERE IS DATA IN THE TABLE SO DO UPDATE STATEMENTS
                    sInsert = "UPDATE workerscompcode Set "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause without a leading comma. When it is
                        ' empty, the comma left after "Set" is removed before the WHERE.
                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated)))
                            sInsert += "TimeCreated =:TimeCreated"
                        End If
                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified)))
                            sInsert += ",TimeModified=:TimeModified"
                        End If
                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", aWorkersCompCode.EditSequence))
                            sInsert += ",EditSequence=:EditSequence"
                        End If
                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", (aWorkersCompCode.Name)))
                            sInsert += ",Name=:Name"
                        End If
                        If aWorkersCompCode.IsActive <> "" Then
                            ' The same positional rule applies: this list runs TimeCreated through
                            ' NextEffectiveDate, then UserData and ListID, matching the
                            ' SET text and the WHERE.
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive)))
                            sInsert += ",IsActive=:IsActive"
                        End If
                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.Add(New OracleParameter("Description", aWorkersCompCode.Desc))
                            sInsert += ",Description=:Description"
                        End If
                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.Add(New OracleParameter("CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate)))
                            sInsert += ",CurrentRate=:CurrentRate"
                        End If
                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.Add(New OracleParameter("CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate)))
                            sInsert += ",CurrentEffectiveDate=:CurrentEffectiveDate"
                        End If
                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.Add(New OracleParameter("NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate)))
                            sInsert += ",NextRate=:NextRate"
                        End If
                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.Add(New OracleParameter("NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate)))
                            sInsert += ",NextEffectiveDate=:NextEffectiveDate"
                        End If
                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", aWorkersCompCode.UserData))
                            sInsert += ",UserData=:UserData"
                        End If
                        ' With only Name and UserData set, the text "UPDATE workerscompcode Set
                        ' ,Name=:Name,UserData=:UserData" becomes "UPDATE workerscompcode Set
                        ' Name=:Name,UserData=:UserData" before " WHERE ListID=:ListID" is
                        ' appended.
                        sInsert = sInsert.Replace("UPDATE workerscompcode Set ,", "UPDATE workerscompcode Set ")
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", aWorkersCompCode.ListID))
                            sInsert += " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1

                Else

                    'THERE IS NO DATA IN THE TABLE. DO INSERT STATEMENTS

                    sInsertKey = ""
                    sInsertVal = ""

                    sInsert = "INSERT INTO workerscompcode ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' In the insert branch the parameters are added in the same order as the
                        ' column and value lists, starting with ListID.
                        If aWorkersCompCode.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", aWorkersCompCode.ListID))
                            sInsertKey += "ListID"
                            sInsertVal += ":ListID"
                        End If

                        If aWorkersCompCode.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(aWorkersCompCode.TimeCreated)))
                            sInsertKey += ",TimeCreated"
                            sInsertVal += ",:TimeCreated"
                        End If

                        If aWorkersCompCode.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(aWorkersCompCode.TimeModified)))
                            sInsertKey += ",TimeModified"
                            sInsertVal += ",:TimeModified"
                        End If

                        If aWorkersCompCode.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", aWorkersCompCode.EditSequence))
                            sInsertKey += ",EditSequence"
                            sInsertVal += ",:EditSequence"
                        End If

                        If aWorkersCompCode.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", aWorkersCompCode.Name))
                            sInsertKey += ",Name"
                            sInsertVal += ",:Name"
                        End If

                        If aWorkersCompCode.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(aWorkersCompCode.IsActive)))
                            sInsertKey += ",IsActive"
                            sInsertVal += ",:IsActive"
                        End If

                        If aWorkersCompCode.Desc <> "" Then
                            .Parameters.Add(New OracleParameter("Description", aWorkersCompCode.Desc))
                            sInsertKey += ",Description"
                            sInsertVal += ",:Description"
                        End If

                        If aWorkersCompCode.CurrentRate <> "" Then
                            .Parameters.Add(New OracleParameter("CurrentRate", Convert.ToDecimal(aWorkersCompCode.CurrentRate)))
                            sInsertKey += ",CurrentRate"
                            sInsertVal += ",:CurrentRate"
                        End If

                        If aWorkersCompCode.CurrentEffectiveDate <> "" Then
                            .Parameters.Add(New OracleParameter("CurrentEffectiveDate", Convert.ToDateTime(aWorkersCompCode.CurrentEffectiveDate)))
                            sInsertKey += ",CurrentEffectiveDate"
                            sInsertVal += ",:CurrentEffectiveDate"
                        End If

                        If aWorkersCompCode.NextRate <> "" Then
                            .Parameters.Add(New OracleParameter("NextRate", Convert.ToDecimal(aWorkersCompCode.NextRate)))
                            sInsertKey += ",NextRate"
                            sInsertVal += ",:NextRate"
                        End If

                        If aWorkersCompCode.NextEffectiveDate <> "" Then
                            .Parameters.Add(New OracleParameter("NextEffectiveDate", Convert.ToDateTime(aWorkersCompCode.NextEffectiveDate)))
                            sInsertKey += ",NextEffectiveDate"
                            sInsertVal += ",:NextEffectiveDate"
                        End If

                        If aWorkersCompCode.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", aWorkersCompCode.UserData))
                            sInsertKey += ",UserData"
                            sInsertVal += ",:UserData"
                        End If

                        sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1

                End If


            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & aWorkersCompCode.ListID & ". " + sInsert + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle", ex.Message, aWorkersCompCode.ListID)
                Continue For
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each aWorkersCompCode In workersCompCodeList

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                'DELETES for rateHistory
                DeleteChildRecordFromDB("ratehistory", aWorkersCompCode.ListID)
                RaiseEvent StatusEvent("Sending to database: RateHistory")
                Dim lineCounter As Int64 = 0
                Dim totalChars As Int64 = aWorkersCompCode.rateHistoryList.Count

                For Each aRateHistory As RateHistory In aWorkersCompCode.rateHistoryList
                    Try
                        lineCounter += 1
                        RaiseEvent RecordEvent(lineCounter, totalChars)
                        sInsert = ""
                        sInsertKey = ""
                        sInsertVal = ""
                        sInsert = "INSERT INTO ratehistory ( "
                        Dim separator As String = ""
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' The child insert follows the same Rate-then-EffectiveDate separator
                            ' rule. With only Rate set, and a parent key and SeqNum present, the
                            ' text is "INSERT INTO ratehistory ( Rate,PARENT_IDKEY,SeqNum ) VALUES
                            ' ( :Rate,:PARENT_IDKEY,:SeqNum )".
                            If aRateHistory.Rate <> "" Then
                                .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(aRateHistory.Rate)))
                                sInsertKey += "Rate"
                                sInsertVal += ":Rate"
                                separator = ","
                            Else
                                separator = ""
                            End If
                            If aRateHistory.EffectiveDate <> "" Then
                                .Parameters.Add(New OracleParameter("EffectiveDate", Convert.ToDateTime(aRateHistory.EffectiveDate)))
                                sInsertKey += separator + "EffectiveDate"
                                sInsertVal += separator + ":EffectiveDate"
                                separator = ","
                            Else
                                separator = ""
                            End If


                            If aRateHistory.Rate = "" And aRateHistory.EffectiveDate = "" Then
                                Continue For
                            End If

                            If aRateHistory.PARENT_IDKEY <> "" Then
                                .Parameters.Add(New OracleParameter("PARENT_IDKEY", aRateHistory.PARENT_IDKEY))
                                sInsertKey += ",PARENT_IDKEY"
                                sInsertVal += ",:PARENT_IDKEY"
                            End If
                            If aRateHistory.SeqNum <> -1 Then
                                ' SeqNum is bound as text, as in the other three routines.
                                .Parameters.Add(New OracleParameter("SeqNum", aRateHistory.SeqNum.ToString))
                                sInsertKey += ",SeqNum"
                                sInsertVal += ",:SeqNum"
                            End If
                            sInsert = sInsert & sInsertKey & " ) VALUES ( " & sInsertVal & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sInsert
                        End With

                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Oracle db. PARENT_IDKEY:" & aRateHistory.PARENT_IDKEY & ". " + sInsert + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "")
                        Continue For
                    End Try
                Next

            Next
        End If

    End Sub

#End Region


#End Region


End Class
