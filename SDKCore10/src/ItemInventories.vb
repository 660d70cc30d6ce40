Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the iteminventory table
''' in step with QuickBooks ItemInventory records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemInventories
    'list of ItemInventory records parsed from QuickBooks
    Public itemInventoryList As New List(Of ItemInventory)
    'list of ItemInventory records read from the database to send to QuickBooks
    Public itemInventoryListToUpd As New List(Of ItemInventory)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in every request, trace and error entry, while
    ''' TableNameDB names the database table that rows are written to and deleted from; the two
    ''' differ only in case.
    ''' </summary>
    Public Const TableNameQB As String = "ItemInventory"
    Public Const TableNameDB As String = "iteminventory"
    ''' <summary>
    ''' EnumTableName is passed together with TableNameQB to each request builder, so the two must
    ''' always name the same QuickBooks object.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.ItemInventory
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    'Counts the records received from QuickBooks during a block populate
    Private mRecordCount As Integer = 0

    ' Events to communicate with the application front-end
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' RecordEvent reports progress as (done, total): SendResponseToDatabase raises it with
    ''' gRecordSent and gtotalRecord, and the add, update and delete paths raise it with their own
    ''' counters against the counts read from gTableList.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent is raised whenever gCancel is seen set, and also when the database connection
    ''' cannot be opened, so the front-end treats both the same way.
    ''' </summary>
    Public Event CancelEvent()

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' The handoff queue between the retrieval thread and the writing thread; every Enqueue and
    ''' Dequeue on it is done inside SyncLock on the queue itself.
    ''' </summary>
    Private mItemInventoryParsedQueue As New Queue(Of List(Of ItemInventory))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' The entry point for a full load; the record count decides whether the load runs as a
            ' single request or as iterator blocks.
            glog.LogEntry(gInfo, "Populating ItemInventory Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemInventory Table.")
            ' gRecordSent is the numerator of every RecordEvent that SendResponseToDatabase
            ' raises, so it starts at zero for each load.
            gRecordSent = 0
            itemInventoryList = New List(Of ItemInventory)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the count in gRetCount as a string, and gStatusMessage
            ' explains a failure or an empty result.
            GetRecordCount(TableNameQB, EnumTableName)
            ' The comparison is on the string, so only a literal "0" skips loading; a count that
            ' fails TryParse falls through to the single-request path below.
            If gRetCount <> "0" Then
                ' TryParse writes straight into gtotalRecord, which the block paths then use as
                ' their starting total. With AmountRecordsPerQuery 500, a count of 1200 takes a
                ' block path and a count of 300 stays here.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading picks between overlapping retrieval with writing
                        ' and fetching and writing one block at a time.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' One request for the whole table; the reply lands in gResponse and the status in
                ' gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means the request produced no reply at all, so there is
                ' nothing for GetAttributes to read.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemInventory: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the ItemInventoryQueryRs status into gStatusCode,
                ' gStatusSeverity and gStatusMessage; WalkItemInventoryQueryRs later relies on
                ' that gStatusCode.
                GetAttributes(TableNameQB)
                ' "-1" is treated as a hard failure, while any other non-zero code falls through
                ' to the message check after this block.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemInventory: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' Only status "0" leads to parsing and writing; the method returns True right
                ' after the write.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' No response string is passed, so the parser reads gResponse, which still
                    ' holds this query's reply.
                    WalkItemInventoryQueryRs(itemInventoryList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' SendResponseToDatabase expects an open connection, so it is opened here,
                    ' after the table setup above.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemInventory Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is reset to the number of records actually parsed, so progress
                    ' events run from 1 to that count.
                    gtotalRecord = itemInventoryList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemInventoryList)
                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was neither "0" nor "-1". These
            ' two messages mean an empty table or a feature this company file lacks, and are
            ' logged as information rather than as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemInventory is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemInventory Table. " & gStatusMessage, gMyName)
            End If
            ' Both the informational case and the warning case still report success, so an empty
            ' or unsupported table does not stop the caller.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemInventory Table. " & ex.Message, gMyName)
            ' NewError records the failure under this table's QuickBooks name in addition to the
            ' log entry.
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlockMultiThreat    Retrieves blocks on a second thread while this one writes them
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlockMultiThreat() As Boolean
        ' The countdown moves by AmountRecordsPerQuery per block written, from the count that
        ' Populate read, so the loop ends after the last block.
        Dim remainingRecords As Integer = gtotalRecord
        ' Retrieval runs on a second thread that fills mItemInventoryParsedQueue, while this
        ' thread drains the queue into the database.
        Try
            ' Fresh queues make sure that no block left over from an earlier run is written in
            ' this one.
            mResponseQueue = New Queue(Of String)
            mItemInventoryParsedQueue = New Queue(Of List(Of ItemInventory))
            mRecordCount = 0
            itemInventoryList = New List(Of ItemInventory)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts, so no queued block can be
            ' written into a table that is about to be dropped or emptied.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb writes gResponse, gRetCount, gtotalRecord and gIteratorID while
            ' this thread runs, which is why no other operation of this class may run at the same
            ' time.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            ' The connection is opened after the thread has started, so the first QuickBooks query
            ' overlaps the connection setup.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemInventory Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop polls the queue until the retrieval thread has finished and every block it
            ' queued has been written.
            While True
                If gCancel Then
                    ' Abort ends the retrieval thread; its handler recognises the abort message
                    ' and returns without logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty queue means either that the next block is still being fetched or that
                ' retrieval is finished; the check below tells the two apart.
                If mItemInventoryParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemInventoryParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    ' Waits 10 ms before polling again rather than spinning.
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' Example: gtotalRecord 1200 and AmountRecordsPerQuery 500 give 700, then 200,
                ' then -300 after the third block, which together with an ended thread and an
                ' empty queue ends the loop.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' The lock matches the one the retrieval thread takes when it enqueues.
                SyncLock mItemInventoryParsedQueue
                    itemInventoryList = mItemInventoryParsedQueue.Dequeue
                End SyncLock
                ' Progress events use gtotalRecord, which the retrieval thread has already reset
                ' to the first block's count plus the iterator's remaining count.
                SendResponseToDatabase(itemInventoryList)
                itemInventoryList = New List(Of ItemInventory)
                ' A second exit point, so the loop ends right after the last block instead of
                ' waiting for the next empty-queue poll.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemInventoryParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            ' Errors are logged, recorded with NewError and saved with TraceErrorSave before
            ' returning False.
            glog.LogEntry(gError, "Populate Block MultiThreat ItemInventory Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemInventory)
        ' Each response goes through mResponseQueue and is dequeued straight away, so at most one
        ' response sits in that queue at a time here.
        Try
            ' True starts a new iterator with no ID; the reply and the iterator state come back
            ' through gResponse, gRetCount, gIteratorRemainingCount and gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' Example: the first block returns 500 and the iterator reports 700 remaining, so
            ' gtotalRecord becomes 1200, overriding the count that Populate read.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' mRecordCount counts the records received so far and drives the loop below.
            mRecordCount = CInt(gRetCount)
            ' Peek comes before Dequeue, so the trace saves exactly the response that is parsed
            ' next.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemInventoryQueryRs(_blockList, mResponseQueue.Dequeue)
            ' The list is queued only after it has been fully parsed, so the writer never sees a
            ' half-filled block.
            SyncLock mItemInventoryParsedQueue
                mItemInventoryParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Continues the iterator until the received count reaches the total taken from the
            ' first reply.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Waits in 100 ms steps while more than ten responses are queued, which limits how
                ' far retrieval can run ahead.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' False continues the iterator named by gIteratorID from the previous reply.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list for each block, so the list already queued for the writer is never
                ' added to again.
                _blockList = New List(Of ItemInventory)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemInventoryQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemInventoryParsedQueue
                    mItemInventoryParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The count is added after queuing; a zero count ends the loop, so a reply with no
                ' records cannot cause an endless loop when the total is never reached.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            ' Any other error ends retrieval; the writer sees the thread has ended and stops once
            ' the queue is empty.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemInventory Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        ' Runs entirely on the calling thread: fetch a block, write it, and only then ask for the
        ' next one.
        Try
            gRecordSent = 0
            ' mRecordCount is reset so the loop below counts only the records of this run.
            mRecordCount = 0
            itemInventoryList = New List(Of ItemInventory)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Starts the iterator; the first block of up to AmountRecordsPerQuery records lands in
            ' gResponse.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed before the table is touched, so a cancel at this point
            ' leaves the table as it was.
            WalkItemInventoryQueryRs(itemInventoryList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Same table setup as in Populate, done once, before the first block is written.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemInventory Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' While the first block is written, gtotalRecord still holds the count from Populate,
            ' and it is replaced just below.
            SendResponseToDatabase(itemInventoryList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Example: the first block returned 500 records, so mRecordCount becomes 500; with 700
            ' remaining the total is 1200 and two more blocks follow.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count of received records after each block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                itemInventoryList = New List(Of ItemInventory)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each pass continues the same iterator through gIteratorID.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before the zero check, and an empty block exits before it is
                ' parsed or written.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                WalkItemInventoryQueryRs(itemInventoryList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each block is written before the next request, so at most one block is held in
                ' memory.
                SendResponseToDatabase(itemInventoryList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemInventory Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'RefreshFromQB    Brings the records changed in QuickBooks since the last run into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function RefreshFromQB() As Boolean
        ' Deletions are applied first, then one refresh request fetches the changed records. Returns
        ' False when nothing changed as well as on errors.
        Try
            glog.LogEntry(gInfo, "Refreshing ItemInventory Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemInventory Table.")
            ' Deletions and changes both go through SendResponseToDatabase and its counters, so
            ' the counter starts at zero.
            gRecordSent = 0
            itemInventoryList = New List(Of ItemInventory)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are handled first and catch their own errors, so a failure there does not
            ' stop the refresh of changed records.
            HandlesDeletedListFromQB()
            ' One request returns the changed records, with no block iteration, so the whole
            ' change set is parsed and written in a single pass.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The same response and status checks as in Populate follow.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemInventory: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemInventory: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                ' The refresh trace is saved before parsing, from the same gResponse.
                TraceRefreshSave(TableNameQB)
                WalkItemInventoryQueryRs(itemInventoryList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Unlike Populate, the table is neither set up nor opened here, so the database
                ' connection must already be open when RefreshFromQB is called.
                gtotalRecord = itemInventoryList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemInventoryList)
                Return True
            End If

            ' "No matching object" here means that nothing changed since the last run, so it is
            ' logged as information.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemInventory table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemInventory table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemInventory table. " & gStatusMessage, gMyName)
            End If
            ' Every path that does not write records returns False, including the harmless
            ' no-change case.
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        Try
            ' Asks QuickBooks for the list records deleted for this object type; the status is
            ' read by GetAttributesListDeleted, not by GetAttributes.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Fills gListDeletedRetList, which both loops below read.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' The flag is handed to the table delete, and the deletion is logged only if
                    ' it is still True after that call.
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' The mirrored items row is removed first, passing False, and then the row
                        ' of this table.
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' The two flags are independent, so the same deletions can be applied to the
                ' database and also recorded there.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged here and not rethrown, so RefreshFromQB goes on with the changed
            ' records.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete.
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemInventory table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemInventory table.")
            gRecordSent = 0
            ' _requestID numbers the add and modify requests of this run, one per row in list
            ' order, starting at 1.
            Dim _requestID As Integer = 1
            ' Request and response XML are collected per ListID for the whole run; every row that
            ' reaches DeleteRecords, AddRecords or ModRecords adds a pair, apart from early exits.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            itemInventoryListToUpd = New List(Of ItemInventory)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The four readers are appended in this order, so every refresh row is handled before
            ' any update, add or delete row.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("Database queried")

            ' The counts come from the entry for gCurrentTableNameDB and serve as the totals in
            ' RecordEvent for each kind of operation.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemInventory In itemInventoryListToUpd
                Try
                    ' RefreshRecords, AddRecords, ModRecords and the error calls read the row's
                    ' key and UserData from these globals rather than from the record.
                    gIDKEYUpdating = _record.ListID
                    gUserData = _record.UserData
                    ' Operation must be exactly one of these four lowercase words.
                    If _record.Operation = "delete" Then
                        DeleteRecords(_record)
                    End If
                    If _record.Operation = "add" Then
                        AddRecords(_record, _requestID)
                    End If
                    If _record.Operation = "update" Then
                        ModRecords(_record, _requestID)
                    End If
                    If _record.Operation = "refresh" Then
                        RefreshRecords(_record)
                    End If
                    ' The ID moves on for every row, whatever the outcome.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    ' Increased in the handler as well, so no two rows of a run share a request ID
                    ' even after a failure.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemInventory table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked between rows; each operation method also checks it before
                ' sending.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved only once the whole list has been processed.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' dataReaderObject is declared outside this method; the reader is used late-bound through
        ' Object, so any reader that has Read and Close works here.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemInventory
                ' SetDataFromDB fills the record, including Operation and UserData, from the
                ' current row.
                _record.SetDataFromDB(dataReaderObject)
                itemInventoryListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemInventory As ItemInventory)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Fetches the current QuickBooks copy of the row by gIDKEYUpdating.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Both a severity other than "Error" and a non-empty reply are needed before the
            ' database copy is overwritten.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemInventoryList = New List(Of ItemInventory)
                WalkItemInventoryQueryRs(itemInventoryList, gResponse)
                ' WalkItemInventoryRet never sets UserData, so the value read from the database
                ' row is put back before writing.
                itemInventoryList.First.UserData = gUserData
                SendResponseToDatabase(itemInventoryList)
                ' The result is placed in gOperationResult before SetOperationFieldListID is
                ' called for the row.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemInventoryList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A missing record gets a warning and is also logged and recorded as an error.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemInventory is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemInventory Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemInventory table. ListID:" & _tempItemInventory.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemInventory As ItemInventory)
        Try
            ' In trial mode the row is skipped with a warning and nothing is sent to QuickBooks.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The delete request is sent by ListID; its status lands in gStatusCode and
            ' gStatusMessage.
            DeleteListRecordFromQB(_tempItemInventory.ListID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
            ' The stored response is gResponse with any QuickBooks error text appended.
            gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                ' gRecordDeleted runs across the rows of this run and is reported against
                ' gRecordDeleteCount.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemInventory.ListID, gMyName)
                ' Without gRefreshDatabase the database rows stay as they were and only a warning
                ' is logged.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempItemInventory.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemInventory.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemInventory. Record: " & _tempItemInventory.ListID & ". " & gStatusMessage, gMyName)
                ' The row is marked "Error" only when gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemInventory table. ListID:" & _tempItemInventory.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' Deletes the row in this table first and then the mirrored items row; both DeleteRecords
        ' and AddRecords use it.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemInventory As ItemInventory, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns "" when the row can be sent and an error text
            ' otherwise.
            Dim _checkBeforeSend As String = _tempItemInventory.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The header carries _requestID; BuildXml_AddRq also returns "" on success and an
                ' error text on failure.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempItemInventory.BuildXml_AddRq()
                ' A build failure always marks the row "Error", whatever
                ' gSetOperationFieldToResult says.
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the request built in gXmlBuilder and returns the raw reply.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' QuickBooks error text overrides the severity as the recorded result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gResponse))
                ' Success requires a severity other than "Error" and a non-empty reply.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase the row is rebuilt from the add response; otherwise it
                    ' is only marked "Added" when gSetOperationFieldToResult is set.
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemInventory.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemInventoryList = New List(Of ItemInventory)
                        ' True selects ItemInventoryAddRs, so the record carries the ListID,
                        ' EditSequence and times that QuickBooks assigned.
                        WalkItemInventoryQueryRs(itemInventoryList, gResponse, True)
                        itemInventoryList.First.UserData = gUserData
                        SendResponseToDatabase(itemInventoryList)
                        gOperationResult = "Added"
                        ' The row is now keyed by the new ListID, so that ID is the one marked
                        ' "Added".
                        SetOperationFieldListID(TableNameDB, itemInventoryList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                    End If
                Else
                    ' A rejected add marks the row "Error" under its database ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemInventory. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A row that fails the pre-check is never sent; its error text is stored as the
                ' response and recorded through NewError.
                gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemInventory table. ListID: " & _tempItemInventory.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemInventory table. ListID:" & _tempItemInventory.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemInventory As ItemInventory, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_ModRq works like the add check: "" means the row can be sent.
            Dim _checkBeforeSend As String = _tempItemInventory.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The whole request is rebuilt on each pass, so a refreshed EditSequence goes into
                ' the next send.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemInventory.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Any status other than "3200" ends the loop. Example: a first send answered
                    ' with 3200 and a second with 0 make two sends, and the second reply is the
                    ' one recorded.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemInventory)
                    ' The ModRs reply is parsed only to take its EditSequence for the next
                    ' attempt.
                    WalkItemInventoryQueryRs(_modRs, gResponse, False, True)
                    _tempItemInventory.EditSequence = _modRs.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gResponse))
                ' gOperationResult becomes "Updated" before the branches, so both the refresh path
                ' and the mark-only path record that result.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemInventoryList = New List(Of ItemInventory)
                        ' The modify response already holds the updated record, so no separate
                        ' query is needed to refresh the row.
                        WalkItemInventoryQueryRs(itemInventoryList, gResponse, False, True)
                        ' UserData is restored from the database row because the parser leaves it
                        ' unset.
                        itemInventoryList.First.UserData = gUserData
                        SendResponseToDatabase(itemInventoryList)
                        SetOperationFieldListID(TableNameDB, itemInventoryList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                    End If
                Else
                    ' A rejected modify always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemInventory. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A row that fails the pre-check is never sent, and its check text stands in as
                ' the response.
                gRequestXmlList.Add(Tuple.Create(_tempItemInventory.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventory.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemInventory table. ListID: " & _tempItemInventory.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventory.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemInventory table. ListID:" & _tempItemInventory.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Public Sub SendResponseToDatabase(_itemInventoryList As List(Of ItemInventory))
        ' The first pass writes every record into this table; the items mirror waits for the
        ' second pass.
        For Each _record As ItemInventory In _itemInventoryList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent rises before the write, so a failed record still advances the
                ' progress count.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemInventory")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The last argument is False only when UserData is not supported, gAppendData is
                ' not empty and the table had no records. A True result from WriteRow is counted
                ' as an update and False as an insert.
                If WriteRow(TableNameDB, "ListID", ItemInventoryColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' A failing record is logged with its ListID, and the loop goes on with the next
                ' record.
                glog.LogEntry(gError, "Error Populating database. ItemInventory ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        'each item is mirrored into the shared items table
        For Each _record As ItemInventory In _itemInventoryList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The items name is FullName, or Name when FullName is empty. Example: FullName ""
                ' and Name "Bolt" write "Bolt".
                WriteItemsRow(_record.ListID, If(_record.FullName <> "", _record.FullName, _record.Name), TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the iteminventory table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemInventoryColumns(_row As ItemInventory) As List(Of String())
        ' The order of this list is the order in which columns are written. AssignEvenIfUsed,
        ' AllowOverride and ForceUOMChange are never set by WalkItemInventoryRet, so records
        ' parsed from QuickBooks write whatever those properties hold by default.
        Return New List(Of String()) From {
            New String() {"ListID", "t", _row.ListID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"Name", "t", _row.Name},
            New String() {"FullName", "t", _row.FullName},
            New String() {"BarCodeValue", "t", _row.BarCodeValue},
            New String() {"AssignEvenIfUsed", "b", _row.AssignEvenIfUsed},
            New String() {"AllowOverride", "b", _row.AllowOverride},
            New String() {"IsActive", "b", _row.IsActive},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"ParentRef_ListID", "t", _row.ParentRef_ListID},
            New String() {"ParentRef_FullName", "t", _row.ParentRef_FullName},
            New String() {"Sublevel", "i", _row.Sublevel},
            New String() {"ManufacturerPartNumber", "t", _row.ManufacturerPartNumber},
            New String() {"UnitOfMeasureSetRef_ListID", "t", _row.UnitOfMeasureSetRef_ListID},
            New String() {"UnitOfMeasureSetRef_FullName", "t", _row.UnitOfMeasureSetRef_FullName},
            New String() {"ForceUOMChange", "b", _row.ForceUOMChange},
            New String() {"IsTaxIncluded", "b", _row.IsTaxIncluded},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"SalesDesc", "t", _row.SalesDesc},
            New String() {"SalesPrice", "n", _row.SalesPrice},
            New String() {"IncomeAccountRef_ListID", "t", _row.IncomeAccountRef_ListID},
            New String() {"IncomeAccountRef_FullName", "t", _row.IncomeAccountRef_FullName},
            New String() {"PurchaseDesc", "t", _row.PurchaseDesc},
            New String() {"PurchaseCost", "n", _row.PurchaseCost},
            New String() {"PurchaseTaxCodeRef_FullName", "t", _row.PurchaseTaxCodeRef_FullName},
            New String() {"PurchaseTaxCodeRef_ListID", "t", _row.PurchaseTaxCodeRef_ListID},
            New String() {"COGSAccountRef_ListID", "t", _row.COGSAccountRef_ListID},
            New String() {"COGSAccountRef_FullName", "t", _row.COGSAccountRef_FullName},
            New String() {"PrefVendorRef_ListID", "t", _row.PrefVendorRef_ListID},
            New String() {"PrefVendorRef_FullName", "t", _row.PrefVendorRef_FullName},
            New String() {"AssetAccountRef_ListID", "t", _row.AssetAccountRef_ListID},
            New String() {"AssetAccountRef_FullName", "t", _row.AssetAccountRef_FullName},
            New String() {"ReorderPoint", "n", _row.ReorderPoint},
            New String() {"Max", "n", _row.Max},
            New String() {"QuantityOnHand", "n", _row.QuantityOnHand},
            New String() {"AverageCost", "n", _row.AverageCost},
            New String() {"QuantityOnOrder", "n", _row.QuantityOnOrder},
            New String() {"QuantityOnSalesOrder", "n", _row.QuantityOnSalesOrder},
            New String() {"CustomField1", "t", _row.CustomField1},
            New String() {"CustomField2", "t", _row.CustomField2},
            New String() {"CustomField3", "t", _row.CustomField3},
            New String() {"CustomField4", "t", _row.CustomField4},
            New String() {"CustomField5", "t", _row.CustomField5},
            New String() {"CustomField6", "t", _row.CustomField6},
            New String() {"CustomField7", "t", _row.CustomField7},
            New String() {"CustomField8", "t", _row.CustomField8},
            New String() {"CustomField9", "t", _row.CustomField9},
            New String() {"CustomField10", "t", _row.CustomField10},
            New String() {"CustomField11", "t", _row.CustomField11},
            New String() {"CustomField12", "t", _row.CustomField12},
            New String() {"CustomField13", "t", _row.CustomField13},
            New String() {"CustomField14", "t", _row.CustomField14},
            New String() {"CustomField15", "t", _row.CustomField15},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the ItemInventoryQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemInventoryList.
    Private Sub WalkItemInventoryQueryRs(_itemInventoryList As List(Of ItemInventory), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' Cancel is checked before loading and again before each record.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver, LoadXml fetches no external DTDs or entities.
            xmldoc.XmlResolver = Nothing
            ' An explicit response wins; an empty string falls back to gResponse, so an empty
            ' reply can never be parsed on purpose.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs takes precedence when both flags are True.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryQueryRs")
            End If
            ' When the expected element is missing, the list is left unchanged and nothing is
            ' logged.
            If nodelist.Count > 0 Then
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The leading "//" makes the search cover the whole document, not only the node
                ' just selected, so every ItemInventoryRet in the reply is collected.
                Dim ListItemInventoryRet As XmlNodeList = gResponseNode.SelectNodes("//ItemInventoryRet")
                For rCtr As Integer = 0 To ListItemInventoryRet.Count - 1
                    If gCancel Then Exit Sub
                    ' Each record is added by WalkItemInventoryRet, so one bad record is skipped
                    ' without losing the others.
                    WalkItemInventoryRet(ListItemInventoryRet.Item(rCtr), _itemInventoryList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemInventory Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemInventoryQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemInventoryRet into a ItemInventory and adds it to the list. A missing element leaves its field "".
    Public Sub WalkItemInventoryRet(ByVal ItemInventoryRet As XmlNode, _itemInventoryList As List(Of ItemInventory))
        Try
            If gCancel Then Exit Sub
            ' A null node adds nothing to the list.
            If ItemInventoryRet Is Nothing Then Exit Sub
            Dim _record As New ItemInventory
            With _record
                ' Every path starts with "./" so that only the direct children of this
                ' ItemInventoryRet are read, never a match in another record.
                If ItemInventoryRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemInventoryRet.SelectSingleNode("./ListID").InnerText
                ' Times are converted by DateTimeFromQBToDB before they are stored; the other
                ' values keep the reply's text as it is.
                If ItemInventoryRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemInventoryRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemInventoryRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemInventoryRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemInventoryRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemInventoryRet.SelectSingleNode("./EditSequence").InnerText
                If ItemInventoryRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemInventoryRet.SelectSingleNode("./Name").InnerText
                If ItemInventoryRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ItemInventoryRet.SelectSingleNode("./FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemInventoryRet.SelectSingleNode("./BarCodeValue").InnerText
                ' Booleans and numbers are stored as their text, and ItemInventoryColumns assigns
                ' them their kinds when writing.
                If ItemInventoryRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemInventoryRet.SelectSingleNode("./IsActive").InnerText
                If ItemInventoryRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemInventoryRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemInventoryRet.SelectSingleNode("./ClassRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ItemInventoryRet.SelectSingleNode("./ParentRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ItemInventoryRet.SelectSingleNode("./ParentRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ItemInventoryRet.SelectSingleNode("./Sublevel").InnerText
                If ItemInventoryRet.SelectSingleNode("./ManufacturerPartNumber") IsNot Nothing Then .ManufacturerPartNumber = ItemInventoryRet.SelectSingleNode("./ManufacturerPartNumber").InnerText
                If ItemInventoryRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID") IsNot Nothing Then .UnitOfMeasureSetRef_ListID = ItemInventoryRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName") IsNot Nothing Then .UnitOfMeasureSetRef_FullName = ItemInventoryRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = ItemInventoryRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If ItemInventoryRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemInventoryRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemInventoryRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./SalesDesc") IsNot Nothing Then .SalesDesc = ItemInventoryRet.SelectSingleNode("./SalesDesc").InnerText
                If ItemInventoryRet.SelectSingleNode("./SalesPrice") IsNot Nothing Then .SalesPrice = ItemInventoryRet.SelectSingleNode("./SalesPrice").InnerText
                If ItemInventoryRet.SelectSingleNode("./IncomeAccountRef/ListID") IsNot Nothing Then .IncomeAccountRef_ListID = ItemInventoryRet.SelectSingleNode("./IncomeAccountRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./IncomeAccountRef/FullName") IsNot Nothing Then .IncomeAccountRef_FullName = ItemInventoryRet.SelectSingleNode("./IncomeAccountRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./PurchaseDesc") IsNot Nothing Then .PurchaseDesc = ItemInventoryRet.SelectSingleNode("./PurchaseDesc").InnerText
                If ItemInventoryRet.SelectSingleNode("./PurchaseCost") IsNot Nothing Then .PurchaseCost = ItemInventoryRet.SelectSingleNode("./PurchaseCost").InnerText
                If ItemInventoryRet.SelectSingleNode("./PurchaseTaxCodeRef/FullName") IsNot Nothing Then .PurchaseTaxCodeRef_FullName = ItemInventoryRet.SelectSingleNode("./PurchaseTaxCodeRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./PurchaseTaxCodeRef/ListID") IsNot Nothing Then .PurchaseTaxCodeRef_ListID = ItemInventoryRet.SelectSingleNode("./PurchaseTaxCodeRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./COGSAccountRef/ListID") IsNot Nothing Then .COGSAccountRef_ListID = ItemInventoryRet.SelectSingleNode("./COGSAccountRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./COGSAccountRef/FullName") IsNot Nothing Then .COGSAccountRef_FullName = ItemInventoryRet.SelectSingleNode("./COGSAccountRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./PrefVendorRef/ListID") IsNot Nothing Then .PrefVendorRef_ListID = ItemInventoryRet.SelectSingleNode("./PrefVendorRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./PrefVendorRef/FullName") IsNot Nothing Then .PrefVendorRef_FullName = ItemInventoryRet.SelectSingleNode("./PrefVendorRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./AssetAccountRef/ListID") IsNot Nothing Then .AssetAccountRef_ListID = ItemInventoryRet.SelectSingleNode("./AssetAccountRef/ListID").InnerText
                If ItemInventoryRet.SelectSingleNode("./AssetAccountRef/FullName") IsNot Nothing Then .AssetAccountRef_FullName = ItemInventoryRet.SelectSingleNode("./AssetAccountRef/FullName").InnerText
                If ItemInventoryRet.SelectSingleNode("./ReorderPoint") IsNot Nothing Then .ReorderPoint = ItemInventoryRet.SelectSingleNode("./ReorderPoint").InnerText
                If ItemInventoryRet.SelectSingleNode("./Max") IsNot Nothing Then .Max = ItemInventoryRet.SelectSingleNode("./Max").InnerText
                If ItemInventoryRet.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = ItemInventoryRet.SelectSingleNode("./QuantityOnHand").InnerText
                If ItemInventoryRet.SelectSingleNode("./AverageCost") IsNot Nothing Then .AverageCost = ItemInventoryRet.SelectSingleNode("./AverageCost").InnerText
                If ItemInventoryRet.SelectSingleNode("./QuantityOnOrder") IsNot Nothing Then .QuantityOnOrder = ItemInventoryRet.SelectSingleNode("./QuantityOnOrder").InnerText
                If ItemInventoryRet.SelectSingleNode("./QuantityOnSalesOrder") IsNot Nothing Then .QuantityOnSalesOrder = ItemInventoryRet.SelectSingleNode("./QuantityOnSalesOrder").InnerText
                If ItemInventoryRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemInventoryRet.SelectSingleNode("./ExternalGUID").InnerText
                ' The fifteen custom fields are passed together with the DataExtRet nodes to
                ' SetCustomFieldByTableNameQB, which matches them for this table.
                If ItemInventoryRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemInventoryRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' The record is added only after every field has been read, so an exception part-way
            ' through leaves it out of the list.
            _itemInventoryList.Add(_record)
        Catch ex As Exception
            ' The error is logged and recorded with NewError, and the caller goes on with the next
            ' ItemInventoryRet.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemInventoryRet", ex.Message)
        End Try
    End Sub

End Class
