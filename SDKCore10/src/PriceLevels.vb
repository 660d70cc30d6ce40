Imports System.IO
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Moves price levels and their per-item prices between the accounting software and the database:
''' full load, incremental refresh with deletions, and database-driven adds, edits, deletes and
''' refreshes sent back.
''' </summary>
Public Class PriceLevels

    ''' <summary>
    ''' Working buffer that every populate, refresh and per-record write-back replaces with a new
    ''' list before parsing a response into it.
    ''' </summary>
    Public priceLevelList As New List(Of PriceLevel)
    ''' <summary>
    ''' Records read from the database for UpdateQB, in the order refresh, update, add, delete.
    ''' </summary>
    Public priceLevelListToUpd As New List(Of PriceLevel)
    ''' <summary>
    ''' Passed with the enum value to every request call in this class, and used as the source name
    ''' in NewError and the trace saves.
    ''' </summary>
    Public Const TableNameQB As String = "PriceLevel"
    ''' <summary>
    ''' Passed to the database helpers for deletes, table creation, the operation field and the
    ''' UpdateQB queries. The SQL strings in the four writers spell pricelevel and
    ''' pricelevelperitemret literally, so changing this constant does not change those statements.
    ''' </summary>
    Public Const TableNameDB As String = "pricelevel"

    ''' <summary>
    ''' The methods below pass Enumerations.qbTableName.PriceLevel directly; this constant holds the
    ''' same value.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.PriceLevel

    ''' <summary>
    ''' All five capability flags are True for this table: inserts, updates, deletes, full populate
    ''' and refresh are each handled by the methods below.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True


    ''' <summary>
    ''' Status text for the caller's display; raised before each long step.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Progress as sent-so-far over total; the pair means different counters in the populate and
    ''' update paths.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever gCancel stops work; the method then returns False or exits without finishing
    ''' the list.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Names the child table being written, with an empty name marking the end of that child batch.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' Raised once per child row with the row's position under its parent and the child total. The
    ''' total is summed over all parents before the child pass starts, so with parents holding 2 and
    ''' 3 rows the first reports (1,5), (2,5) and the second (1,5), (2,5), (3,5).
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    ''' <summary>
    ''' Full load: counts, queries all price levels, optionally recreates or clears both tables,
    ''' then writes every record. Returns False on cancel, empty reply, status -1, no connection or
    ''' exception; returns True for other warnings, including "not found".
    ''' </summary>
    Public Function Populate() As Boolean

        ' Every step below runs inside this Try, so an exception from any helper is logged,
        ' recorded through NewError and turned into a False return.
        Try
            glog.LogEntry(gInfo, "Populating PriceLevel Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating PriceLevel Table.")
            ' The writer methods increment gRecordSent once per record; resetting it here starts
            ' this run's count at zero.
            gRecordSent = 0
            ' A fresh list keeps records parsed by an earlier populate, refresh or write-back from
            ' being written again by SendResponseToDatabase.
            priceLevelList = New List(Of PriceLevel)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' The cancel flag is polled between each remote step, so a cancel takes effect only at
            ' these points or inside the writer loops.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' gRetCount is compared as text; "0" skips the query and falls through to the
            ' status-message checks below.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.PriceLevel)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The reply text is left in gResponse, which the empty check, GetAttributes and
                ' WalkPriceLevelQueryRs below all read.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.PriceLevel)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply means the request itself failed; gStatusMessage holds the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' Must run before the status checks and before WalkPriceLevelQueryRs, which reads
                ' gStatusCode again to decide whether to parse.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' Only status "0" writes data; any other non-negative code falls through and the
                ' method still returns True.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    ' Called without a response argument, so it parses gResponse under the
                    ' PriceLevelQueryRs root.
                    WalkPriceLevelQueryRs(priceLevelList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord becomes the denominator of RecordEvent in the writers; it
                    ' counts parsed records, so a PriceLevelRet dropped by WalkPriceLevelRet is
                    ' not included.
                    gtotalRecord = priceLevelList.Count
                    gRecordSent = 0

                    ' Both tables are rebuilt or emptied together, so the child table never keeps
                    ' rows for parents that are gone.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' Recreating happens only when deleting is selected, tables are to be
                        ' built from scratch and gTableHasRecords is False; the child table is
                        ' named literally here and in the writers.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "pricelevelperitemret", gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        ' With the same delete setting but no rebuild, all rows are cleared
                        ' instead. Any other gAppendData value keeps existing rows, and the
                        ' writers then update rows whose ListID is already present when their
                        ' lookup runs.
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("pricelevelperitemret", True)
                    End If
                    ' The table create or delete above runs before this connection check, so a
                    ' failed connection here leaves the tables already emptied.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating PriceLevel Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' SendResponseToDatabase catches its own exceptions, so this method returns
                    ' True even if writing failed.
                    SendResponseToDatabase()
                    ' True here means the reply was parsed and handed to the writers, not that
                    ' every row was written.
                    Return True
                End If
            End If
            ' Exact match on the message text; any wording change sends this case to the generic
            ' warning below.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' Returning True treats an empty or unsupported table as a normal outcome rather
                ' than a failure of the run.
                glog.LogEntry(gWarning, "PriceLevel is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            ' Reached by non-zero, non-negative status codes and by a zero record count whose
            ' message is not the not-found text. Both log a warning and still return True.
            glog.LogEntry(gWarning, "Could not populate PriceLevel Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            ' The parse and write steps catch their own exceptions, so exceptions reaching here
            ' come from the count, request, status and table-preparation calls.
            glog.LogEntry(gError, "Error Populating PriceLevel Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating PriceLevel Table. ", ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Incremental load: applies deletions first, then writes changed records. Unlike Populate it
    ''' opens no connection itself and returns False when nothing changed.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        ' As in Populate, any exception ends the refresh with a logged error and a False return.
        ' Deletions already applied by HandlesDeletedListFromQB stay applied.
        Try

            glog.LogEntry(gInfo, "Refreshing PriceLevel Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing PriceLevel Table.")
            ' Reset so the writer's per-record counter starts from zero for this refresh.
            gRecordSent = 0
            ' Fresh list so only records from this refresh reply are written.
            priceLevelList = New List(Of PriceLevel)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions are applied before the changed records are written, and failures inside
            ' are only logged, so the refresh continues.
            HandlesDeletedListFromQB()

            ' Sent after the deleted-list handling, so gResponse and the status globals now
            ' describe the changed-records query, not the deleted-list reply.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.PriceLevel)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty reply ends the refresh with False before GetAttributes runs.
            If gResponse = "" Then
                glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' Status 0 is the only code that writes data. A positive code falls through to the
            ' message checks and then to the generic error log.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkPriceLevelQueryRs(priceLevelList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Denominator for RecordEvent progress in the writer; it counts parsed records
                ' only.
                gtotalRecord = priceLevelList.Count
                gRecordSent = 0
                ' Returns True as soon as the writer finishes, whatever the writer logged for
                ' individual records.
                SendResponseToDatabase()
                Return True
            End If
            ' No changes since the last run is reported as False, not as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "PriceLevel table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If
            ' Gives the same outcome as the check above, for the message variant prefixed with the
            ' table name. Both are logged as information and return False.
            If gStatusMessage = "PriceLevel table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            ' Any other status code or message is logged as an error. The return is False here
            ' too, so callers cannot tell this case from "no changes" by the result alone.
            glog.LogEntry(gError, "Error Refreshing PriceLevel table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PriceLevel table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the deleted-list query; it can remove matching rows locally, record the deletions in
    ''' their own table, or both, as the two options are independent.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        ' Exceptions are logged and recorded but not rethrown, so RefreshFromQB goes on to the
        ' changed-records query either way.
        Try

            ' Asks for deleted price levels. The reply replaces gResponse, which is why this runs
            ' before the refresh query is sent.
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.PriceLevel)
            ' Reads the status of the deleted-list reply. Any code other than 0, including the
            ' not-found case, skips both options without logging.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Fills gListDeletedRetList, which both loops below iterate.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim response As Boolean = True
                    ' Each deleted item is handled in turn. An exception from either delete call
                    ' ends both loops through the catch, and items after it are left as they were.
                    For Each item In gListDeletedRetList
                        ' Child rows go first so no per-item rows are left pointing at a removed
                        ' price level.
                        DeleteChildRecordFromDB("pricelevelperitemret", item.ListID)
                        ' response is passed in and read back afterwards to decide whether this
                        ' deletion is logged.
                        DeleteListRecordFromDB(TableNameDB, item.ListID, response)
                        ' Only deletions the database confirmed are logged.
                        If response Then
                            glog.LogEntry(gInfo, item.PrintData(), "ListDeleted", False)
                        End If
                    Next
                End If
                ' Runs independently of the flag above, so deleted items can be recorded even when
                ' their rows are kept, and the reverse.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each item In gListDeletedRetList
                        ' Each deleted item is written on its own through
                        ' SendListDeletedRecordsToDatabase.
                        SendListDeletedRecordsToDatabase(item)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB PriceLevel table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Write-back: gathers database rows flagged refresh, update, add and delete, loads their child
    ''' rows, then handles each item on its own. A failure on one item is logged and the loop moves
    ''' on; cancel returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        ' An exception outside the per-item Try ends the run with False. If it comes from the
        ' queries or the child loads, no item has been sent yet.
        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. PriceLevel table.", gMyName, False)

            Dim requestID As Integer

            RaiseEvent StatusEvent("Updating to QuickBooks. PriceLevel table.")
            gRecordSent = 0
            ' requestID starts at 1 and advances once per item, whatever its operation. With items
            ' refresh, update and add in that order, the add is built with requestID 3.
            requestID = 1

            ' The request and reply lists are rebuilt for each run; the add, modify and delete
            ' handlers below append pairs keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' Cleared so rows collected by an earlier UpdateQB call are not sent again.
            priceLevelListToUpd = New List(Of PriceLevel)
            RaiseEvent StatusEvent("Querying database...")

            'Get Modified/Deleted/Refresh records by List
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The order of these four queries is the order in which items are sent: refreshes,
            ' then updates, adds and deletes.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            ' A Nothing reader means no rows for that operation; the loop is skipped and the next
            ' query runs.
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempPriceLevel As New PriceLevel
                    ' The item is filled from the current row; the Operation and UserData values
                    ' read in the dispatch loop come from here.
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                End While
                ' Closed before dataReaderObject is reassigned to the next query's reader, so no
                ' reader from this query stays open.
                dataReaderObject.Close()
            End If
            ' Updates are appended after refreshes. A row returned by more than one of these
            ' queries appears more than once and is dispatched each time.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempPriceLevel As New PriceLevel
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                End While
                dataReaderObject.Close()
            End If
            ' Adds follow updates. Their ListIDs come from the database row, and AddRecords later
            ' replaces that row with the one the add returns when gRefreshDatabase is on.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempPriceLevel As New PriceLevel
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                End While
                dataReaderObject.Close()
            End If
            ' Deletes are gathered last, so they are sent after every refresh, update and add in
            ' the run.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim tempPriceLevel As New PriceLevel
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                End While
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Child rows are loaded for every item, including deletes and refreshes, before any
            ' item is sent.
            For Each item In priceLevelListToUpd
                ' Each item's per-item price rows are looked up by its ListID and attached to that
                ' item. This lookup has no Nothing check, so a Nothing reader raises an exception
                ' that ends the run with False through the outer catch.
                dataReaderObject = GetDataRecordsByTableChildName("pricelevelperitemret", item.ListID)
                While dataReaderObject.Read
                    Dim tempPriceLevelPerItemRet As New PriceLevelPerItemRet
                    tempPriceLevelPerItemRet.SetDataFromDB(dataReaderObject)
                    item.priceLevelPerItemRetList.Add(tempPriceLevelPerItemRet)
                End While
                ' Closed for each item before the next lookup reassigns dataReaderObject.
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Totals from the table list are used as the denominators in the RecordEvent progress
            ' counts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' All four count lookups use gCurrentTableNameDB, which is set outside this class,
            ' rather than TableNameDB.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' Items are sent one at a time in list order. Each has its own Try, so one failure
            ' does not stop the rest.
            For Each item In priceLevelListToUpd
                Try
                    ' Add, modify, refresh and the error calls read these globals, so they must be
                    ' set before the item is dispatched.
                    gIDKEYUpdating = item.ListID
                    ' UserData from the database row is copied onto the record that refresh, add
                    ' or modify writes back, so the write-back keeps it.
                    gUserData = item.UserData
                    'See if it is a delete
                    If item.Operation = "delete" Then
                        DeleteRecords(item)
                    End If
                    'See if it is a add
                    If item.Operation = "add" Then
                        AddRecords(item, requestID)
                    End If
                    ' Each operation is tested with its own If and compared as exact lowercase
                    ' text. An item matching none of the four is skipped but still uses up a
                    ' requestID.
                    If item.Operation = "update" Then
                        ModRecords(item, requestID)
                    End If
                    If item.Operation = "refresh" Then
                        RefreshRecords(item)
                    End If
                    ' Advanced after the handler returns, whether the handler succeeded or logged
                    ' its own error.
                    requestID = requestID + 1
                Catch ex As Exception
                    ' The ID advances on failure too, so every item keeps a distinct requestID.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PriceLevel table. ListID:" & item.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked between items, so the item in progress finishes before the run
                ' stops.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Reached only when the loop finishes without a cancel; the request and reply lists
            ' are complete at this point.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PriceLevel table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one price level by ListID and overwrites the database row with it, keeping the
    ''' UserData from the database.
    ''' </summary>
    Private Sub RefreshRecords(_tempPriceLevel As PriceLevel)

        ' Errors are logged against gIDKEYUpdating and not rethrown, so UpdateQB continues with
        ' the next item whatever happens here.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Refresh records from QuickBooks back to database once the update is done.
            '-------------------------------------------------------------------------
            SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.PriceLevel, gIDKEYUpdating)
            ' Status globals are read here, before the severity check and before
            ' WalkPriceLevelQueryRs, which tests gStatusCode.
            GetAttributes(TableNameQB)
            ' Warnings count as success; only severity "Error" or an empty reply go to the error
            ' branch.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' The shared list is replaced so only the re-read record goes to
                ' SendResponseToDatabase.
                priceLevelList = New List(Of PriceLevel)
                ' The reply is passed explicitly and parsed under the PriceLevelQueryRs root,
                ' since this is a query by ListID.
                WalkPriceLevelQueryRs(priceLevelList, gResponse)
                ' First throws when the reply held no PriceLevelRet; the catch below logs it
                ' against gIDKEYUpdating.
                priceLevelList.First.UserData = gUserData
                ' Writes through the same upsert as Populate: the row with this ListID is updated
                ' when the lookup runs and finds it, otherwise a new row is inserted.
                SendResponseToDatabase()

                ' No RecordEvent is raised for refreshes; only the operation field reports the
                ' outcome.
                gOperationResult = "Refreshed"
                ' Marks the row by the ListID read back from the reply.
                SetOperationFieldListID(TableNameDB, priceLevelList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found case logs a warning and then also falls through to the error log
                ' and NewError below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "PriceLevel is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database PriceLevel Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. PriceLevel table. ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one price level by ListID. Trial mode stops here with only a warning, and the
    ''' operation field is left unchanged.
    ''' </summary>
    Private Sub DeleteRecords(_tempPriceLevel As PriceLevel)

        Try
            ' Checked before cancel and before any request, so in trial mode nothing is sent and
            ' nothing is added to the request or reply lists.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Sends the delete by ListID. The reply and its status land in gResponse and the
            ' status globals read below.
            DeleteListRecordFromQB(_tempPriceLevel.ListID, TableNameQB)

            ' Each request and its reply are stored as a pair keyed by ListID; gResponseQBError is
            ' appended so failed replies keep their error text.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gResponse + gResponseQBError))

            ' Only status 0 counts as deleted, so a warning with a non-zero code goes to the error
            ' branch. Add and modify test severity instead.
            If gStatusCode = "0" Then
                ' gRecordDeleted is global and not reset in this class; RecordEvent reports it
                ' against gRecordDeleteCount from the table list.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPriceLevel.ListID, gMyName, False)

                ' Without gRefreshDatabase the row stays in the database after the remote delete.
                If gRefreshDatabase = True Then
                    ' Removes the local parent row after the remote delete succeeded; rows in
                    ' pricelevelperitemret are not touched here.
                    DeleteListRecordFromDB(TableNameDB, _tempPriceLevel.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPriceLevel.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' The operation field is not updated on this success path.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: PriceLevel. Record: " & _tempPriceLevel.ListID & ". " & gStatusMessage, gMyName, False)

                ' Unlike add and modify failures, a delete failure updates the operation field
                ' only when gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PriceLevel table. ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one add. A pre-send check failure is recorded in place of a reply. On success the
    ''' database row is replaced from the response when gRefreshDatabase is on.
    ''' </summary>
    Private Sub AddRecords(_tempPriceLevel As PriceLevel, ByVal _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim errorOnReq As String = ""
            ' An empty string means the record passed; any text is the reason it was not sent.
            errorOnReq = _tempPriceLevel.CheckBeforeSend_AddRq()
            If errorOnReq = "" Then
                ' The header uses this item's requestID from UpdateQB, so each add in the run
                ' carries a distinct ID.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' As in ModRecords, a non-empty build result (the builder has logged and
                ' recorded the error) ends the method with nothing sent or counted, and the row
                ' is marked like a failed add.
                errorOnReq = _tempPriceLevel.BuildXml_AddRq
                If errorOnReq <> "" Then
                    ' The partly built request is recorded with the build error in place of a
                    ' reply, so the pair lists still hold an entry for this ListID.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, errorOnReq))
                    gOperationResult = "Error"
                    ' Marked Error whatever gSetOperationFieldToResult says, the same as a failed
                    ' send.
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                ' The footer closes the request only after the body built without error.
                ' NewSendRequest then sends it and returns the reply text.
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                ' Reads the add reply's status into the globals; WalkPriceLevelQueryRs below
                ' depends on the gStatusCode set here.
                GetAttributesFromAddRs(TableNameQB)

                ' The pair is recorded before success is judged, so failed adds keep their request
                ' and reply too.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gResponse + gResponseQBError))

                ' The added counter goes up only when the add succeeded, so RecordEvent totals
                ' count successes.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        ' The row is removed by the database's ListID before the row from the add
                        ' response is written, so that only the record keyed by the ListID the
                        ' accounting software returned remains.
                        DeleteListRecordFromDB(TableNameDB, _tempPriceLevel.ListID, False)
                        priceLevelList = New List(Of PriceLevel)
                        ' Parses under PriceLevelAddRs, so the record written back is the one
                        ' returned by the add, not the database row that was sent.
                        WalkPriceLevelQueryRs(priceLevelList, gResponse, True)
                        ' First throws if the response held no PriceLevelAddRet; the Try in this
                        ' method catches it, after the old row has already been deleted.
                        priceLevelList.First.UserData = gUserData
                        ' The writer inserts the returned record as a new row when no row with its
                        ' ListID exists.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' The operation field is set on the row keyed by the returned ListID,
                        ' which is the row just written.
                        SetOperationFieldListID(TableNameDB, priceLevelList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row keeps the ListID it was sent with,
                        ' and the operation field changes only when gSetOperationFieldToResult is
                        ' on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: PriceLevel. " & gStatusMessage, gMyName, False)
                    ' A failed add always writes "Error" to the operation field here, unlike the
                    ' pre-send check below, which writes it only when gSetOperationFieldToResult
                    ' is on.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The check message is stored in place of a reply, so the pair lists still show
                ' why this ListID was not sent.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, errorOnReq))

                glog.LogEntry(gError, "PriceLevel table. ListID: " & _tempPriceLevel.ListID & ". Error . " & errorOnReq, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                End If
                NewError(TableNameQB, "AddRecords", errorOnReq, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PriceLevel table. ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one modify, retrying on 3200 with a fresh EditSequence. On success the row is
    ''' rewritten from the response when gRefreshDatabase is on.
    ''' </summary>
    Private Sub ModRecords(_tempPriceLevel As PriceLevel, ByVal _requestID As Integer)

        Try
            'Modify record
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim errorOnReq As String = ""
            Dim errorOnGet As String = ""
            ' As in AddRecords, an empty string means the record passed the pre-send check.
            errorOnReq = _tempPriceLevel.CheckBeforeSend_ModRq()
            If errorOnReq = "" Then
' Retry target. Jumping back rebuilds the header and body with the same _requestID from the item
' as it now stands.
RedoIfError:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_ModRq (the builder has logged and recorded
                ' the error) ends the method before anything is sent or counted, and the row is
                ' marked like a failed modify.
                errorOnReq = _tempPriceLevel.BuildXml_ModRq()
                If errorOnReq <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, errorOnReq))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest

                ' Status globals come from the modify reply; the 3200 check, the severity test and
                ' the parse below all read them.
                GetAttributesFromModRs(TableNameQB)

                'Retry with modified EditSequence
                If gStatusCode = "3200" Then
                    ' A separate list keeps the shared priceLevelList untouched during the retry.
                    Dim queriedPriceLevelList As New List(Of PriceLevel)
                    ' The 3200 reply is parsed as a ModRs, and its first PriceLevelRet supplies
                    ' the EditSequence, so that reply must contain one.
                    WalkPriceLevelQueryRs(queriedPriceLevelList, gResponse, False, True)
                    ' The item's EditSequence is replaced with the one from the reply, and the
                    ' request is then rebuilt from that item.
                    _tempPriceLevel.EditSequence = queriedPriceLevelList.First.EditSequence
                    ' Only the final attempt's request and reply are recorded below; a 3200
                    ' attempt adds no pair to the lists.
                    GoTo RedoIfError
                End If

                'Report operation status
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gResponse + gResponseQBError))

                ' Like gRecordAdded, this counts only the modifies that succeeded.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' gOperationResult is set here, before the SetOperationFieldListID call in the
                    ' refresh branch.
                    gOperationResult = "Updated"
                    If gRefreshDatabase = True Then
                        priceLevelList = New List(Of PriceLevel)
                        ' Parsed under PriceLevelModRs, so the database row receives the record
                        ' exactly as the modify reply returned it.
                        WalkPriceLevelQueryRs(priceLevelList, gResponse, False, True)
                        ' Unlike the add path, the row is not deleted first: the modify keeps the
                        ' same ListID, so the writer's upsert finds the existing row when its
                        ' lookup runs.
                        priceLevelList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, priceLevelList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                        End If
                    End If
                Else
                    ' A failed modify always marks the row Error, like a failed add.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: PriceLevel. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' The check message is recorded in place of a reply for this ListID.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempPriceLevel.ListID, errorOnReq))

                glog.LogEntry(gError, "PriceLevel table. ListID: " & _tempPriceLevel.ListID & ". Error . " & errorOnReq, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                End If
                NewError(TableNameQB, "ModRecords", errorOnReq, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. PriceLevel table. ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Azure and SQLServer share one writer; any other DbType writes nothing. Exceptions are
    ''' only logged here, so callers cannot see a failure.
    ''' </summary>
    Private Sub SendResponseToDatabase()

        ' Every writer reads the shared priceLevelList, so callers replace that list before
        ' calling here.
        Try
            Select Case gDatabaseSchema.DbType

                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Only exceptions that escape a writer reach here; the writers catch errors for each
            ' record themselves.
            glog.LogEntry(gError, "Error Sending PriceLevel Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each price level by ListID, then rewrites child rows when gSupportSubTablesPopulate
    ''' is on. A failing record is logged and skipped, and the loop continues.
    ''' </summary>
    Private Sub AccessPopulate()
        ' These strings are reused for every parent and child statement. Each is reset before a
        ' statement is built, and sqlAction is also written to the error log.
        Dim sqlSelect As String = ""
        Dim sqlAction As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        ' Declared once outside the loop and typed Object because ExecuteScalar returns a boxed
        ' value; the > 0 test below compares it late bound.
        Dim count As Object = 0
        ' Running total of child rows, summed in the parent pass and passed as the total to
        ' ChildRecordEvent in the child pass.
        Dim cLI As Long = 0

        ' First pass writes parents only. Each record's insert or update has its own Try, so one
        ' failing record is logged and the loop moves on.
        For Each pl In priceLevelList
            Try
                'Check for termination request
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts records attempted, including ones whose statement fails
                ' below.
                gRecordSent = gRecordSent + 1
                sqlAction = ""
                RaiseEvent StatusEvent("Sending to database: PriceLevel")

                ' When none of these holds (appending into an empty table with no UserData
                ' support), no lookup runs. The flags do not change inside the loop, so count
                ' stays 0 and every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' COUNT(*) by ListID decides between the update and insert paths.
                    sqlSelect = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    ' OleDb binds parameters by position, not by name; with one placeholder here
                    ' the single parameter lines up.
                    commandAccess = New OleDbCommand(sqlSelect, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", pl.ListID)
                    count = commandAccess.ExecuteScalar()
                End If

                'If record count greater then 0, then the record exists.
                If count > 0 Then
                    'Update if record exists for incremental updates
                    sqlAction = "UPDATE pricelevel Set "
                    ' A new command per statement. OleDb binds by position, so each parameter
                    ' below is added in the same order as its placeholder is appended to
                    ' sqlAction, and ListID is added last to match the WHERE at the end.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        'UPDATE - Processing
                        .Parameters.Clear()
                        ' Only TimeCreated is appended without a leading comma. Without it, the
                        ' comma left at the start of the SET list is removed before the WHERE.
                        If pl.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the text
                            ' produced by the walker must be readable in that culture or the
                            ' record is skipped by the catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlAction = sqlAction & "TimeCreated=@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlAction = sqlAction & ",TimeModified=@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlAction = sqlAction & ",EditSequence=@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlAction = sqlAction & ",Name=@Name"
                        End If

                        If pl.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false" in any case; any
                            ' other text throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlAction = sqlAction & ",IsActive=@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlAction = sqlAction & ",PriceLevelType=@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture's number
                            ' format; text it cannot read throws and the record is skipped.
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlAction = sqlAction & ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlAction = sqlAction & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlAction = sqlAction & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            ' UserData is written only when non-empty, so an empty value leaves
                            ' the stored UserData in place on update.
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlAction = sqlAction & ",UserData=@UserData"
                        End If

                        ' Equal created and modified times mark the row QBAdded, and an earlier
                        ' created time marks it QBUpdated. If created is later than modified,
                        ' LSData is left alone. Either time being empty makes DateTime.Parse throw
                        ' and the record is skipped.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            End If
                        End If

                        ' Example: with TimeCreated empty and only Name set, the text is UPDATE
                        ' pricelevel Set ,Name=@Name and becomes UPDATE pricelevel Set Name=@Name
                        ' before the WHERE is added.
                        sqlAction = sqlAction.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")
                        ' ListID is bound after every SET parameter, which keeps the positional
                        ' order OleDb needs.
                        If pl.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            sqlAction = sqlAction & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    ' An exception from ExecuteNonQuery skips the counter and the RecordEvent for
                    ' this record and goes to the catch below.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded are global and this class does not reset them,
                    ' so their sum carries whatever they held when the writer started.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    'Insert Record
                    'Create insert string
                    sqlFields = ""
                    sqlValues = ""
                    ' The insert text is built from two parallel strings, sqlFields for column
                    ' names and sqlValues for placeholders, kept in the same order.
                    sqlAction = "INSERT INTO pricelevel ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only insert column without a leading comma, so an insert
                        ' needs a non-empty ListID to form valid SQL.
                        If pl.ListID <> "" Then
                            ' Example: a record with only ListID and Name set becomes INSERT INTO
                            ' pricelevel ( ListID,Name ) VALUES ( @ListID,@Name ).
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            sqlFields = sqlFields & "ListID"
                            sqlValues = sqlValues & "@ListID"
                        End If
                        If pl.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlFields = sqlFields & ",Name"
                            sqlValues = sqlValues & ",@Name"
                        End If

                        If pl.IsActive <> "" Then
                            ' The Boolean conversion happens before the statement runs, so bad
                            ' text fails this record without touching the table.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlFields = sqlFields & ",IsActive"
                            sqlValues = sqlValues & ",@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlFields = sqlFields & ",PriceLevelType"
                            sqlValues = sqlValues & ",@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlFields = sqlFields & ",PriceLevelFixedPercentage"
                            sqlValues = sqlValues & ",@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlFields = sqlFields & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlFields = sqlFields & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If

                        ' LSData is the last column added, after UserData, so fields, placeholders
                        ' and positional parameters stay aligned.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            End If

                        End If
                        ' Every field here has a placeholder and a parameter added in the same If
                        ' block above.
                        sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the insert succeeds.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress counts rows written (inserted plus updated), not records attempted.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord) ' Update Count

                ' Running total of child rows over every parent in the list, passed as the total
                ' to ChildRecordEvent.
                cLI = cLI + pl.priceLevelPerItemRetList.Count

            Catch ex As Exception
                ' The failing statement text is logged with the ListID so the skipped record can
                ' be found; NewError is recorded with an empty key.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        ' Per-parent child counter for ChildRecordEvent, reset to zero for each parent below.
        Dim childCount As Long

        ' Child rows are written in a second pass after all parents, and a parent whose own insert
        ' or update failed above still gets its children written.
        If gSupportSubTablesPopulate Then
            ' Second pass, run only when sub-table writing is on; each parent's children are
            ' replaced as a group.
            For Each pl In priceLevelList
                ' Parents with no child rows are skipped entirely, so child rows already stored
                ' for them stay in the table.
                If pl.priceLevelPerItemRetList.Count > 0 Then
                    ' One Try per parent: a failure while writing one child ends that parent's
                    ' remaining children, but the next parent is still written.
                    Try
                        'Check for termination request
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete all rows associated with parent indy in table for child indy
                        'to avoid duplicates (auto numbered key so we don't care)
                        DeleteChildRecordFromDB("pricelevelperitemret", pl.ListID)
                        RaiseEvent ChildTableEvent("PriceLevelPerItemRet")
                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        childCount = 0
                        'INSERT new rows into CHILD TABLE
                        For Each plr In pl.priceLevelPerItemRetList
                            'Update CHILD table Count
                            childCount = childCount + 1
                            ' cLI includes only parents whose first-pass write succeeded, while
                            ' this pass writes the children of every parent that has rows.
                            RaiseEvent ChildRecordEvent(childCount, cLI)

                            'Create insert string
                            sqlFields = ""
                            sqlValues = ""
                            ' Child rows are always inserted, never updated, since the
                            ' DeleteChildRecordFromDB call above removed this parent's previous
                            ' rows.
                            sqlAction = "INSERT INTO pricelevelperitemret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' ItemRef_ListID opens the column list without a comma, so a child
                                ' row needs it for the statement to form.
                                If plr.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", plr.ItemRef_ListID)
                                    sqlFields = sqlFields & "ItemRef_ListID"
                                    sqlValues = sqlValues & "@ItemRef_ListID"
                                End If

                                If plr.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", plr.ItemRef_FullName)
                                    sqlFields = sqlFields & ",ItemRef_FullName"
                                    sqlValues = sqlValues & ",@ItemRef_FullName"
                                End If

                                If plr.CustomPrice <> "" Then
                                    ' Price and percentage texts are converted with
                                    ' Convert.ToDecimal, which reads them in the current culture.
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(plr.CustomPrice))
                                    sqlFields = sqlFields & ",CustomPrice"
                                    sqlValues = sqlValues & ",@CustomPrice"
                                End If

                                If plr.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(plr.CustomPricePercent))
                                    sqlFields = sqlFields & ",CustomPricePercent"
                                    sqlValues = sqlValues & ",@CustomPricePercent"
                                End If

                                If plr.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(plr.AdjustPercentage))
                                    sqlFields = sqlFields & ",AdjustPercentage"
                                    sqlValues = sqlValues & ",@AdjustPercentage"
                                End If

                                If plr.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", plr.AdjustRelativeTo)
                                    sqlFields = sqlFields & ",AdjustRelativeTo"
                                    sqlValues = sqlValues & ",@AdjustRelativeTo"
                                End If

                                If plr.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY links the child row to the parent's ListID, set
                                    ' by WalkPriceLevelRet.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", plr.PARENT_IDKEY)
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 means SeqNum was never set; in that case the column is left
                                ' out of the insert.
                                If plr.SeqNum <> -1 Then
                                    ' SeqNum is bound as text and left to the database to convert.
                                    .Parameters.AddWithValue("@SeqNum", plr.SeqNum.ToString)
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlAction
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The failing child statement is logged under the parent's ListID; rows
                        ' inserted before it stay in the table, as there is no transaction around
                        ' a parent's children.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same upsert and child rewrite as AccessPopulate, using SqlClient named parameters.
    ''' </summary>
    Private Sub SQLServerPopulate()
        ' Same working strings as the Access writer, reused for each parent and child statement.
        Dim sqlSelect As String = ""
        Dim sqlAction As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        ' For SqlClient, ExecuteScalar returns COUNT(*) as a boxed Int32; the > 0 test below
        ' compares it late bound.
        Dim count As Object = 0              'Verifies record existence for incremental adds/updates.
        ' Child total across all parents whose row was written, used only in ChildRecordEvent.
        Dim cLI As Long = 0

        ' One Try per record: a bad date, number or Boolean text, or a failed statement, skips
        ' that record only.
        For Each pl In priceLevelList
            Try
                'Check for termination request
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counts attempts; the RecordEvent below uses the added and updated counters
                ' instead.
                gRecordSent = gRecordSent + 1
                sqlAction = ""
                RaiseEvent StatusEvent("Sending to database: PriceLevel")

                ' Same rule as the Access path: skipping the lookup leaves count at 0, so every
                ' record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlSelect = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    ' Uses the shared oConnSQL connection, which must already be open; this writer
                    ' neither opens nor closes it.
                    commandSQL = New SqlCommand(sqlSelect, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", pl.ListID)
                    ' Returns the number of rows with this ListID; any value above zero sends the
                    ' record down the update path.
                    count = commandSQL.ExecuteScalar
                End If

                'If record count greater then 0, then the record exists.
                If count > 0 Then
                    sqlAction = "UPDATE pricelevel Set "
                    'Update record
                    commandSQL = New SqlCommand
                    ' SqlClient binds parameters by name, so the order of the Parameters calls
                    ' does not have to follow the placeholders.
                    With commandSQL
                        .Parameters.Clear()
                        ' TimeCreated opens the SET list without a comma. Without it, the leading
                        ' comma is removed before the WHERE is appended.
                        If pl.TimeCreated <> "" Then
                            ' AddWithValue infers the parameter type from the converted value, so
                            ' this binds as a date and time rather than as text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlAction = sqlAction & "TimeCreated=@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlAction = sqlAction & ",TimeModified=@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlAction = sqlAction & ",EditSequence=@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlAction = sqlAction & ",Name=@Name"
                        End If

                        If pl.IsActive <> "" Then
                            ' The converted Boolean is bound as a bit parameter.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlAction = sqlAction & ",IsActive=@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlAction = sqlAction & ",PriceLevelType=@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            ' AddWithValue infers a decimal parameter from the converted value.
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlAction = sqlAction & ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlAction = sqlAction & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlAction = sqlAction & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlAction = sqlAction & ",UserData=@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            End If
                        End If

                        ' Example: with TimeCreated and Name both set, the text is UPDATE
                        ' pricelevel Set TimeCreated=@TimeCreated,Name=@Name and the Replace finds
                        ' nothing to change.
                        sqlAction = sqlAction.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")
                        If pl.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            ' The WHERE clause is appended only after the leading-comma cleanup,
                            ' so the Replace never touches it.
                            sqlAction = sqlAction & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted once per statement run, not per row changed.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    'Insert Record
                    'Create insert string
                    sqlFields = ""
                    sqlValues = ""
                    ' The insert column list and placeholder list grow together; each optional
                    ' field adds to both strings and to the parameters in one step.
                    sqlAction = "INSERT INTO pricelevel ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' ListID leads the column list, so each later field can start with a
                        ' comma.
                        If pl.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            sqlFields = sqlFields & "ListID"
                            sqlValues = sqlValues & "@ListID"
                        End If
                        If pl.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlFields = sqlFields & ",Name"
                            sqlValues = sqlValues & ",@Name"
                        End If

                        If pl.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlFields = sqlFields & ",IsActive"
                            sqlValues = sqlValues & ",@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlFields = sqlFields & ",PriceLevelType"
                            sqlValues = sqlValues & ",@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlFields = sqlFields & ",PriceLevelFixedPercentage"
                            sqlValues = sqlValues & ",@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlFields = sqlFields & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlFields = sqlFields & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If

                        ' LSData rule as in the Access path: equal times give QBAdded, an earlier
                        ' created time gives QBUpdated, and unparsable or empty times abort this
                        ' record.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            End If
                        End If
                        ' Example: ListID, Name and IsActive set gives INSERT INTO pricelevel (
                        ' ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive ).
                        sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress is raised after each written record; a record that ends in the catch
                ' raises none.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord) ' Update Count

                ' Example: three parents with 4, 0 and 2 child rows, all written, give cLI 6.
                cLI = cLI + pl.priceLevelPerItemRetList.Count

            Catch ex As Exception
                ' The SQL text is logged with the error so the failing field combination can be
                ' seen.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        Dim childCount As Long

        ' The child pass runs after every parent is handled, and only when
        ' gSupportSubTablesPopulate is on.
        If gSupportSubTablesPopulate Then
            For Each pl In priceLevelList
                If pl.priceLevelPerItemRetList.Count > 0 Then
                    Try
                        'Check for termination request
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete all rows associated with parent indy in table for child indy
                        'to avoid duplicates (auto numbered key so we don't care)
                        DeleteChildRecordFromDB("pricelevelperitemret", pl.ListID)
                        ' Raised per parent, so listeners see the child table name once for each
                        ' parent that has rows.
                        RaiseEvent ChildTableEvent("PriceLevelPerItemRet")
                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        childCount = 0
                        'INSERT new rows into CHILD TABLE
                        For Each plr In pl.priceLevelPerItemRetList
                            'Update CHILD table Count
                            childCount = childCount + 1
                            RaiseEvent ChildRecordEvent(childCount, cLI)

                            'Create insert string
                            sqlFields = ""
                            sqlValues = ""
                            sqlAction = "INSERT INTO pricelevelperitemret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' Named parameters make the child insert independent of parameter
                                ' order, but the field and value strings must still pair up
                                ' position by position.
                                If plr.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", plr.ItemRef_ListID)
                                    sqlFields = sqlFields & "ItemRef_ListID"
                                    sqlValues = sqlValues & "@ItemRef_ListID"
                                End If

                                If plr.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", plr.ItemRef_FullName)
                                    sqlFields = sqlFields & ",ItemRef_FullName"
                                    sqlValues = sqlValues & ",@ItemRef_FullName"
                                End If

                                If plr.CustomPrice <> "" Then
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(plr.CustomPrice))
                                    sqlFields = sqlFields & ",CustomPrice"
                                    sqlValues = sqlValues & ",@CustomPrice"
                                End If

                                If plr.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(plr.CustomPricePercent))
                                    sqlFields = sqlFields & ",CustomPricePercent"
                                    sqlValues = sqlValues & ",@CustomPricePercent"
                                End If

                                If plr.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(plr.AdjustPercentage))
                                    sqlFields = sqlFields & ",AdjustPercentage"
                                    sqlValues = sqlValues & ",@AdjustPercentage"
                                End If

                                If plr.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", plr.AdjustRelativeTo)
                                    sqlFields = sqlFields & ",AdjustRelativeTo"
                                    sqlValues = sqlValues & ",@AdjustRelativeTo"
                                End If

                                If plr.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", plr.PARENT_IDKEY)
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If

                                If plr.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", plr.SeqNum.ToString)
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' Here it is the column list, not the parameter order, that has to
                                ' line up with VALUES.
                                sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlAction
                            End With
                            ' Each child row is a separate statement; an exception leaves the
                            ' earlier children of this parent written.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Same upsert and child rewrite as AccessPopulate, using MySqlClient.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        ' Same layout as the SQL Server writer; only the command and connection types differ.
        Dim sqlSelect As String = ""
        Dim sqlAction As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        ' MySqlClient returns COUNT(*) as a boxed Int64, compared late bound like the other
        ' providers.
        Dim count As Object = 0              'Verifies record existence for incremental adds/updates.
        Dim cLI As Long = 0

        ' Each record gets its own Try; the cancel check inside it exits the method before the
        ' child pass.
        For Each pl In priceLevelList
            Try
                'Check for termination request
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlAction = ""
                RaiseEvent StatusEvent("Sending to database: PriceLevel")

                ' Skipping the lookup leaves count at 0 for every record, so all are inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' MySqlClient accepts @name placeholders and binds them by name.
                    sqlSelect = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlSelect, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", pl.ListID)
                    count = commandMySQL.ExecuteScalar
                End If

                'If record count greater then 0, then the record exists.
                If count > 0 Then
                    ' Update path for a ListID already present; the SET list is built only from
                    ' fields that have text.
                    sqlAction = "UPDATE pricelevel Set "
                    'Update record
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated opens the SET list without a comma, as in the other
                        ' providers.
                        If pl.TimeCreated <> "" Then
                            ' Convert.ToDateTime turns the walker's text into a DateTime before
                            ' binding, so the provider sends a date value, not a string.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlAction = sqlAction & "TimeCreated=@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlAction = sqlAction & ",TimeModified=@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlAction = sqlAction & ",EditSequence=@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlAction = sqlAction & ",Name=@Name"
                        End If

                        If pl.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlAction = sqlAction & ",IsActive=@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlAction = sqlAction & ",PriceLevelType=@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlAction = sqlAction & ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlAction = sqlAction & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlAction = sqlAction & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlAction = sqlAction & ",UserData=@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            ' The LSData comparison uses DateTime.Parse on the same texts that fed
                            ' TimeCreated and TimeModified above.
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlAction = sqlAction & ",LSData=@LSData"
                            End If
                        End If

                        ' After this Replace the SET list starts with its first column, whichever
                        ' optional field came first.
                        sqlAction = sqlAction.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")
                        If pl.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            sqlAction = sqlAction & " WHERE ListID=@ListID"
                        End If

                        ' Uses the shared oConnMySQL connection as it stands; this writer neither
                        ' opens nor closes it.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    'Insert Record
                    'Create insert string
                    sqlFields = ""
                    sqlValues = ""
                    ' Insert path for a ListID with no matching row, or for every record when the
                    ' lookup was skipped.
                    sqlAction = "INSERT INTO pricelevel ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If pl.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", pl.ListID)
                            sqlFields = sqlFields & "ListID"
                            sqlValues = sqlValues & "@ListID"
                        End If
                        If pl.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pl.TimeCreated))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pl.TimeModified))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pl.EditSequence)
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.AddWithValue("@Name", pl.Name)
                            sqlFields = sqlFields & ",Name"
                            sqlValues = sqlValues & ",@Name"
                        End If

                        If pl.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(pl.IsActive))
                            sqlFields = sqlFields & ",IsActive"
                            sqlValues = sqlValues & ",@IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", pl.PriceLevelType)
                            sqlFields = sqlFields & ",PriceLevelType"
                            sqlValues = sqlValues & ",@PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage))
                            sqlFields = sqlFields & ",PriceLevelFixedPercentage"
                            sqlValues = sqlValues & ",@PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pl.CurrencyRef_ListID)
                            sqlFields = sqlFields & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",@CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pl.CurrencyRef_FullName)
                            sqlFields = sqlFields & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",@CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pl.UserData)
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",@LSData"
                            End If
                        End If
                        ' Every column here has a matching @placeholder in sqlValues, built in the
                        ' same If block.
                        sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Reports rows written so far over gtotalRecord. With 10 parsed records, 4
                ' updated, 5 inserted and one failed, the last event reads 9 of 10.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord) ' Update Count

                cLI = cLI + pl.priceLevelPerItemRetList.Count

            Catch ex As Exception
                ' Logged with the statement text; the record is skipped and the next one starts
                ' with fresh field strings.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        Dim childCount As Long

        ' Child pass, after the parent loop has finished all records.
        If gSupportSubTablesPopulate Then
            For Each pl In priceLevelList
                If pl.priceLevelPerItemRetList.Count > 0 Then
                    Try
                        'Check for termination request
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete all rows associated with parent indy in table for child indy
                        'to avoid duplicates (auto numbered key so we don't care)
                        DeleteChildRecordFromDB("pricelevelperitemret", pl.ListID)
                        RaiseEvent ChildTableEvent("PriceLevelPerItemRet")
                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        childCount = 0
                        'INSERT new rows into CHILD TABLE
                        For Each plr In pl.priceLevelPerItemRetList
                            'Update CHILD table Count
                            childCount = childCount + 1
                            RaiseEvent ChildRecordEvent(childCount, cLI)

                            'Create insert string
                            sqlFields = ""
                            sqlValues = ""
                            sqlAction = "INSERT INTO pricelevelperitemret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' Child inserts use the same @name binding as the parent
                                ' statements.
                                If plr.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", plr.ItemRef_ListID)
                                    sqlFields = sqlFields & "ItemRef_ListID"
                                    sqlValues = sqlValues & "@ItemRef_ListID"
                                End If

                                If plr.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", plr.ItemRef_FullName)
                                    sqlFields = sqlFields & ",ItemRef_FullName"
                                    sqlValues = sqlValues & ",@ItemRef_FullName"
                                End If

                                If plr.CustomPrice <> "" Then
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(plr.CustomPrice))
                                    sqlFields = sqlFields & ",CustomPrice"
                                    sqlValues = sqlValues & ",@CustomPrice"
                                End If

                                If plr.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(plr.CustomPricePercent))
                                    sqlFields = sqlFields & ",CustomPricePercent"
                                    sqlValues = sqlValues & ",@CustomPricePercent"
                                End If

                                If plr.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(plr.AdjustPercentage))
                                    sqlFields = sqlFields & ",AdjustPercentage"
                                    sqlValues = sqlValues & ",@AdjustPercentage"
                                End If

                                If plr.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", plr.AdjustRelativeTo)
                                    sqlFields = sqlFields & ",AdjustRelativeTo"
                                    sqlValues = sqlValues & ",@AdjustRelativeTo"
                                End If

                                If plr.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", plr.PARENT_IDKEY)
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If

                                ' The SeqNum set by the walker is the child's 1-based position
                                ' under its parent.
                                If plr.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", plr.SeqNum.ToString)
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlAction
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure here stops this parent's remaining children; the next parent
                        ' begins with its own delete.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Same upsert and child rewrite, with :name placeholders; IsActive is handled differently
    ''' from the other providers.
    ''' </summary>
    Private Sub OraclePopulate()
        ' Same two-pass layout as the other writers, built with OracleCommand and :name
        ' placeholders.
        Dim sqlSelect As String = ""
        Dim sqlAction As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        ' ODP.NET returns COUNT(*) as a boxed Decimal; the > 0 test below compares it late bound.
        Dim count As Object = 0              'Verifies record existence for incremental adds/updates.
        Dim cLI As Long = 0

        ' Each record has its own Try, so one failed statement does not stop the loop.
        For Each pl In priceLevelList
            Try
                'Check for termination request
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlAction = ""
                RaiseEvent StatusEvent("Sending to database: PriceLevel")

                ' Same lookup condition as the other providers; when it is False, every record
                ' takes the insert path.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Oracle uses :name placeholders, and the parameter is added without the
                    ' colon.
                    sqlSelect = "SELECT COUNT(*) FROM pricelevel WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlSelect, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", pl.ListID))
                    count = commandOracle.ExecuteScalar
                End If

                'If record count greater then 0, then the record exists.
                If count > 0 Then
                    'Update if record exists for incremental updates
                    sqlAction = "UPDATE pricelevel Set "
                    'Update record
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' ODP.NET binds by position unless BindByName is set, so each
                        ' Parameters.Add must follow the order of its placeholder in the SQL text.
                        .Parameters.Clear()
                        ' TimeCreated is both the first SET column and the first parameter, so
                        ' position and placeholder agree.
                        If pl.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(pl.TimeCreated)))
                            sqlAction = sqlAction & "TimeCreated=:TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(pl.TimeModified)))
                            sqlAction = sqlAction & ",TimeModified=:TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", pl.EditSequence))
                            sqlAction = sqlAction & ",EditSequence=:EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", pl.Name))
                            sqlAction = sqlAction & ",Name=:Name"
                        End If

                        If pl.IsActive <> "" Then
                            ' Oracle receives IsActive as the text from the response, while the
                            ' other providers convert it to Boolean first.
                            .Parameters.Add(New OracleParameter("IsActive", pl.IsActive))
                            sqlAction = sqlAction & ",IsActive=:IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelType", pl.PriceLevelType))
                            sqlAction = sqlAction & ",PriceLevelType=:PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage)))
                            sqlAction = sqlAction & ",PriceLevelFixedPercentage=:PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", pl.CurrencyRef_ListID))
                            sqlAction = sqlAction & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", pl.CurrencyRef_FullName))
                            sqlAction = sqlAction & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", pl.UserData))
                            sqlAction = sqlAction & ",UserData=:UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlAction = sqlAction & ",LSData=:LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlAction = sqlAction & ",LSData=:LSData"
                            End If
                        End If

                        ' The search text must match the casing of the UPDATE text built above
                        ' exactly, or the Replace would not match.
                        sqlAction = sqlAction.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")
                        If pl.ListID <> "" Then
                            ' Bound last, matching the WHERE placeholder at the end of the text,
                            ' as positional binding requires.
                            .Parameters.Add(New OracleParameter("ListID", pl.ListID))
                            sqlAction = sqlAction & " WHERE ListID=:ListID"
                        End If

                        ' Uses the shared oConnOracle connection as it is at this point.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    'Insert Record
                    'Create insert string
                    sqlFields = ""
                    sqlValues = ""
                    sqlAction = "INSERT INTO pricelevel ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' ListID comes first in both the column list and the parameters, so
                        ' positional binding pairs them.
                        If pl.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", pl.ListID))
                            sqlFields = sqlFields & "ListID"
                            sqlValues = sqlValues & ":ListID"
                        End If
                        If pl.TimeCreated <> "" Then
                            ' Oracle inserts bind by position like the update, so field,
                            ' placeholder and parameter order must stay in step.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(pl.TimeCreated)))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",:TimeCreated"
                        End If
                        If pl.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(pl.TimeModified)))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",:TimeModified"
                        End If
                        If pl.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", pl.EditSequence))
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",:EditSequence"
                        End If
                        If pl.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", pl.Name))
                            sqlFields = sqlFields & ",Name"
                            sqlValues = sqlValues & ",:Name"
                        End If

                        If pl.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", pl.IsActive))
                            sqlFields = sqlFields & ",IsActive"
                            sqlValues = sqlValues & ",:IsActive"
                        End If

                        If pl.PriceLevelType <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelType", pl.PriceLevelType))
                            sqlFields = sqlFields & ",PriceLevelType"
                            sqlValues = sqlValues & ",:PriceLevelType"
                        End If

                        If pl.PriceLevelFixedPercentage <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelFixedPercentage", Convert.ToDecimal(pl.PriceLevelFixedPercentage)))
                            sqlFields = sqlFields & ",PriceLevelFixedPercentage"
                            sqlValues = sqlValues & ",:PriceLevelFixedPercentage"
                        End If

                        If pl.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", pl.CurrencyRef_ListID))
                            sqlFields = sqlFields & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",:CurrencyRef_ListID"
                        End If

                        If pl.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", pl.CurrencyRef_FullName))
                            sqlFields = sqlFields & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",:CurrencyRef_FullName"
                        End If

                        If pl.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", pl.UserData))
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",:UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            ' LSData is the last insert field and the last parameter, keeping
                            ' positions aligned.
                            If DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) = 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",:LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(pl.TimeCreated), DateTime.Parse(pl.TimeModified)) < 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlFields = sqlFields & ",LSData"
                                sqlValues = sqlValues & ",:LSData"
                            End If
                        End If

                        ' Example: ListID and Name set gives INSERT INTO pricelevel ( ListID,Name
                        ' ) VALUES ( :ListID,:Name ), with the parameters added in that order.
                        sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlAction
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord) ' Update Count

                cLI = cLI + pl.priceLevelPerItemRetList.Count

            Catch ex As Exception
                ' Logged with the statement text; the loop continues with the next record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next

        Dim childCount As Long

        ' Child pass for Oracle, after all parents; the same order rule applies to the child
        ' parameters.
        If gSupportSubTablesPopulate Then
            For Each pl In priceLevelList
                If pl.priceLevelPerItemRetList.Count > 0 Then
                    Try
                        'Check for termination request
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete all rows associated with parent indy in table for child indy
                        'to avoid duplicates (auto numbered key so we don't care)
                        DeleteChildRecordFromDB("pricelevelperitemret", pl.ListID)
                        RaiseEvent ChildTableEvent("PriceLevelPerItemRet")
                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        childCount = 0
                        'INSERT new rows into CHILD TABLE
                        For Each plr In pl.priceLevelPerItemRetList
                            'Update CHILD table Count
                            childCount = childCount + 1
                            RaiseEvent ChildRecordEvent(childCount, cLI)

                            'Create insert string
                            sqlFields = ""
                            sqlValues = ""
                            sqlAction = "INSERT INTO pricelevelperitemret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ItemRef_ListID is the first child column and parameter; each
                                ' later If appends column, placeholder and parameter in one step.
                                If plr.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", plr.ItemRef_ListID))
                                    sqlFields = sqlFields & "ItemRef_ListID"
                                    sqlValues = sqlValues & ":ItemRef_ListID"
                                End If

                                If plr.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", plr.ItemRef_FullName))
                                    sqlFields = sqlFields & ",ItemRef_FullName"
                                    sqlValues = sqlValues & ",:ItemRef_FullName"
                                End If

                                If plr.CustomPrice <> "" Then
                                    ' Decimal parameters come from Convert.ToDecimal, which reads
                                    ' the text in the current culture.
                                    .Parameters.Add(New OracleParameter("CustomPrice", Convert.ToDecimal(plr.CustomPrice)))
                                    sqlFields = sqlFields & ",CustomPrice"
                                    sqlValues = sqlValues & ",:CustomPrice"
                                End If

                                If plr.CustomPricePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomPricePercent", Convert.ToDecimal(plr.CustomPricePercent)))
                                    sqlFields = sqlFields & ",CustomPricePercent"
                                    sqlValues = sqlValues & ",:CustomPricePercent"
                                End If

                                If plr.AdjustPercentage <> "" Then
                                    .Parameters.Add(New OracleParameter("AdjustPercentage", Convert.ToDecimal(plr.AdjustPercentage)))
                                    sqlFields = sqlFields & ",AdjustPercentage"
                                    sqlValues = sqlValues & ",:AdjustPercentage"
                                End If

                                If plr.AdjustRelativeTo <> "" Then
                                    .Parameters.Add(New OracleParameter("AdjustRelativeTo", plr.AdjustRelativeTo))
                                    sqlFields = sqlFields & ",AdjustRelativeTo"
                                    sqlValues = sqlValues & ",:AdjustRelativeTo"
                                End If

                                If plr.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", plr.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If

                                ' -1 is the unset marker; SeqNum is bound as text.
                                If plr.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", plr.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If

                                sqlAction = sqlAction & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlAction
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & pl.ListID & ". " & sqlAction & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Parses the reply into the list. Parsing errors are logged, and the list keeps whatever was
    ''' added before the failure.
    ''' </summary>
    Private Sub WalkPriceLevelQueryRs(_priceLevelList As List(Of PriceLevel), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Any failure, from bad XML to an unreadable status code, is logged and recorded, and the
        ' caller continues with whatever the list holds.
        Try
            ' A new document per call, so earlier replies never mix into this parse.
            Dim responseXML As New XmlDocument
            Dim rsList As XmlNodeList
            Dim oPriceLevelRetList As XmlNodeList

            ' An empty _Response means "use the last reply in gResponse", which is how Populate
            ' and RefreshFromQB call this.
            If _Response <> "" Then
                ' The write-back paths pass an explicit reply, since each parses a single add,
                ' modify or query reply.
                responseXML.LoadXml(_Response)
            Else
                responseXML.LoadXml(gResponse)
            End If

            ' The root element depends on the call: AddRs and ModRs responses carry the same
            ' PriceLevelRet shape as a query, so one walker serves all three.
            If _AddRs = True Then
                ' Only the first Rs element with the matching name is used as the status node.
                rsList = responseXML.GetElementsByTagName("PriceLevelAddRs")
            ElseIf _ModRs = True Then
                rsList = responseXML.GetElementsByTagName("PriceLevelModRs")
            Else
                rsList = responseXML.GetElementsByTagName("PriceLevelQueryRs")
            End If
            ' When no matching Rs element is found, the list is left unchanged and nothing is
            ' logged.
            If rsList.Count > 0 Then
                ' gResponseNode is a shared global and keeps this node after the method returns.
                gResponseNode = rsList.Item(0)
                ' Positive status codes (warnings) are still parsed; only negative ones skip the
                ' walk. A non-numeric gStatusCode throws here and is caught below, leaving the
                ' list empty.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // makes this search the whole document, not only the node
                    ' stored in gResponseNode, so every PriceLevelRet in the response is collected
                    ' whichever Rs element matched.
                    oPriceLevelRetList = gResponseNode.SelectNodes("//PriceLevelRet")
                    ' Each PriceLevelRet is handed to WalkPriceLevelRet in document order, so list
                    ' order follows the reply.
                    For i As Integer = 0 To oPriceLevelRetList.Count - 1 Step +1
                        Dim oPriceLevelRet As XmlNode = oPriceLevelRetList.Item(i)
                        ' WalkPriceLevelRet catches its own errors, so one bad PriceLevelRet is
                        ' skipped and the rest are still parsed.
                        WalkPriceLevelRet(oPriceLevelRet, _priceLevelList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PriceLevel Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPriceLevelQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one price level and its per-item prices from a PriceLevelRet node; missing elements
    ''' leave the matching fields at their defaults.
    ''' </summary>
    Private Sub WalkPriceLevelRet(PriceLevelRet As XmlNode, _priceLevelList As List(Of PriceLevel))

        Try
            ' A Nothing node adds nothing to the list.
            If PriceLevelRet Is Nothing Then Exit Sub
            ' A new PriceLevel per node; fields with no matching element keep their defaults.
            Dim pl As New PriceLevel
            With pl

                ' Each field is read with a child XPath; a path with no match is skipped instead
                ' of throwing.
                If Not PriceLevelRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = PriceLevelRet.SelectSingleNode("./ListID").InnerText
                ' Times go through DateTimeFromQBToDB before storage; the writers later convert
                ' that text with Convert.ToDateTime and DateTime.Parse.
                If Not PriceLevelRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(PriceLevelRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not PriceLevelRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(PriceLevelRet.SelectSingleNode("./TimeModified").InnerText)
                If Not PriceLevelRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = PriceLevelRet.SelectSingleNode("./EditSequence").InnerText
                If Not PriceLevelRet.SelectSingleNode("./Name") Is Nothing Then .Name = PriceLevelRet.SelectSingleNode("./Name").InnerText
                ' IsActive is stored as text here. The Access, SQL Server and MySQL writers
                ' convert it to Boolean, while Oracle binds the text as it is.
                If Not PriceLevelRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = PriceLevelRet.SelectSingleNode("./IsActive").InnerText
                If Not PriceLevelRet.SelectSingleNode("./PriceLevelType") Is Nothing Then .PriceLevelType = PriceLevelRet.SelectSingleNode("./PriceLevelType").InnerText
                If Not PriceLevelRet.SelectSingleNode("./PriceLevelFixedPercentage") Is Nothing Then .PriceLevelFixedPercentage = PriceLevelRet.SelectSingleNode("./PriceLevelFixedPercentage").InnerText
                ' Nested reference fields are flattened into the CurrencyRef_ListID and
                ' CurrencyRef_FullName columns.
                If Not PriceLevelRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = PriceLevelRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                If Not PriceLevelRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = PriceLevelRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                ' Only direct PriceLevelPerItemRet children of this PriceLevelRet are read, so
                ' rows from another price level cannot end up here.
                Dim oDataExtRetList As XmlNodeList = PriceLevelRet.SelectNodes("./PriceLevelPerItemRet")
                ' The loop index i gives each child the 1-based position used as its SeqNum below.
                For i As Integer = 0 To oDataExtRetList.Count - 1 Step +1
                    Dim plr As New PriceLevelPerItemRet
                    Dim oDataExtRet As XmlNode = oDataExtRetList.Item(i)
                    ' Item references are flattened the same way as the currency reference on the
                    ' parent.
                    If Not oDataExtRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then plr.ItemRef_ListID = oDataExtRet.SelectSingleNode("./ItemRef/ListID").InnerText
                    If Not oDataExtRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then plr.ItemRef_FullName = oDataExtRet.SelectSingleNode("./ItemRef/FullName").InnerText
                    If Not oDataExtRet.SelectSingleNode("./SeqNo") Is Nothing Then plr.SeqNum = oDataExtRet.SelectSingleNode("./SeqNo").InnerText
                    If Not oDataExtRet.SelectSingleNode("./CustomPrice") Is Nothing Then plr.CustomPrice = oDataExtRet.SelectSingleNode("./CustomPrice").InnerText
                    If Not oDataExtRet.SelectSingleNode("./CustomPricePercent") Is Nothing Then plr.CustomPricePercent = oDataExtRet.SelectSingleNode("./CustomPricePercent").InnerText
                    If Not oDataExtRet.SelectSingleNode("./AdjustPercentage") Is Nothing Then plr.AdjustPercentage = oDataExtRet.SelectSingleNode("./AdjustPercentage").InnerText
                    If Not oDataExtRet.SelectSingleNode("./AdjustRelativeTo") Is Nothing Then plr.AdjustRelativeTo = oDataExtRet.SelectSingleNode("./AdjustRelativeTo").InnerText
                    ' Children take the parent's ListID as PARENT_IDKEY, so ListID has to be read
                    ' before this loop runs; a PriceLevelRet without ListID gives children an
                    ' empty PARENT_IDKEY, and the inserts then leave that column out.
                    plr.PARENT_IDKEY = .ListID
                    ' Position always wins over the SeqNo value read above: the first
                    ' PriceLevelPerItemRet under a price level gets 1, the third gets 3, whatever
                    ' SeqNo said.
                    plr.SeqNum = i + 1
                    ' Children are attached to the parent before it is added, so the writers find
                    ' them on pl.priceLevelPerItemRetList.
                    .priceLevelPerItemRetList.Add(plr)
                Next
            End With
            ' The price level is added only after all its children parsed; an exception anywhere
            ' above drops the whole record, children included.
            _priceLevelList.Add(pl)
        Catch ex As Exception
            ' The error is logged and recorded, and the caller's loop moves on to the next
            ' PriceLevelRet.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkPriceLevelRet", ex.Message, "")
        End Try
    End Sub

End Class
