Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the itemfixedasset table
''' in step with QuickBooks ItemFixedAsset records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemFixedAssets
    'list of ItemFixedAsset records parsed from QuickBooks
    Public itemFixedAssetList As New List(Of ItemFixedAsset)
    'list of ItemFixedAsset records read from the database to send to QuickBooks
    Public itemFixedAssetListToUpd As New List(Of ItemFixedAsset)

    ''' <summary>
    ''' The QuickBooks name is handed to every request, parse, trace and error call in this class,
    ''' while the database name picks the table for reads, writes, deletes and operation-field
    ''' updates.
    ''' </summary>
    Public Const TableNameQB As String = "ItemFixedAsset"
    Public Const TableNameDB As String = "itemfixedasset"
    Public Const EnumTableName As qbTableName = qbTableName.ItemFixedAsset
    ''' <summary>
    ''' These are Public Const, so callers can read them through the class name without making an
    ''' instance; no method in this class branches on them.
    ''' </summary>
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
    ''' The two numbers are always a running count and a total. SendResponseToDatabase passes
    ''' gRecordSent and gtotalRecord, and the delete, add and update paths pass their own counter
    ''' with the count read from gTableList.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time a method sees gCancel set. The raising method then returns False or exits,
    ''' so the front end learns of the stop through this event and not through the return value.
    ''' </summary>
    Public Event CancelEvent()

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' The retrieval thread enqueues and the writing loop dequeues, each inside SyncLock on this
    ''' queue object. That lock is the only thing coordinating the two threads over the blocks.
    ''' </summary>
    Private mItemFixedAssetParsedQueue As New Queue(Of List(Of ItemFixedAsset))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' Populate is the entry point for a full load. It picks one of three paths: the
            ' threaded block load, the serial block load, or a single request written in one pass.
            glog.LogEntry(gInfo, "Populating ItemFixedAsset Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemFixedAsset Table.")
            ' Progress starts at zero for this run, because SendResponseToDatabase increments
            ' gRecordSent once for each record it writes.
            gRecordSent = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked before and after each QuickBooks call, so a cancel set while a
            ' request was running is seen as soon as that request returns.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Sets gRetCount to the count QuickBooks reports, as a string. The branch below
            ' compares it as text.
            GetRecordCount(TableNameQB, EnumTableName)
            ' A count of "0" skips every request and falls through to the status-message logging
            ' at the end, which returns True.
            If gRetCount <> "0" Then
                ' If the text is not a number, TryParse leaves gtotalRecord at 0. The block branch
                ' is then skipped and the single-request path runs.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    ' With AmountRecordsPerQuery 500, a count of 1200 takes a block path. Counts
                    ' of 400 or exactly 500 go on to the single request below.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' Both block paths return directly, so none of the code from here to the
                        ' end of the If runs for a large table.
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
                ' Fills gResponse, and gStatusMessage when something goes wrong. Every check below
                ' reads those globals rather than a return value.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response means the request itself failed. The status message is the
                ' only detail available, so it is logged and False is returned.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemFixedAsset: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' Reads the status attributes of this table's response into gStatusCode,
                ' gStatusMessage and related globals. Both checks below and
                ' WalkItemFixedAssetQueryRs depend on these.
                GetAttributes(TableNameQB)
                ' "-1" is treated as a hard failure. Any code other than "-1" or "0" skips parsing
                ' and ends at the message logging below with a True result.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemFixedAsset: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The trace is saved before parsing, so the raw response is kept even if
                    ' WalkItemFixedAssetQueryRs then logs a parse error.
                    TracePopulateSave(TableNameQB)
                    WalkItemFixedAssetQueryRs(itemFixedAssetList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' In delete mode with an empty-marked table, the table is either rebuilt
                        ' from scratch or just emptied. This happens after the response is parsed,
                        ' so a failed request never leaves the table cleared.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' The connection is opened only after the table is prepared and just before
                    ' the first write. SendResponseToDatabase expects it to be open already.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is reset to the number of records actually parsed, so the
                    ' RecordEvent progress matches what is written rather than the earlier count
                    ' query.
                    gtotalRecord = itemFixedAssetList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemFixedAssetList)
                    ' True is returned after the write loop even if single rows failed, because
                    ' SendResponseToDatabase logs per-record errors and carries on.
                    Return True
                End If
            End If

            ' These two messages mean there is nothing to load: no matching records, or the
            ' feature is off in the company file. They are logged as information, and any other
            ' message is logged as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemFixedAsset Table. " & gStatusMessage, gMyName)
            End If
            ' Populate reports success for empty, unsupported or warning results. Only errors and
            ' cancels return False.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. " & ex.Message, gMyName)
            ' NewError records the failure against this table, in addition to the log entry.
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
        ' remainingRecords holds the count Populate read, taken before the retrieval thread
        ' overwrites gtotalRecord with the iterator's total.
        Try
            ' Fresh queues and counters for each run, so blocks left over from an earlier
            ' cancelled run are never written.
            mResponseQueue = New Queue(Of String)
            mItemFixedAssetParsedQueue = New Queue(Of List(Of ItemFixedAsset))
            mRecordCount = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the thread starts, so it exists or is emptied before
            ' the first block reaches SendResponseToDatabase.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb runs on its own thread and produces blocks while this thread
            ' consumes them. The first QuickBooks request overlaps with opening the database
            ' connection.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            While True
                If gCancel Then
                    ' Abort raises a ThreadAbortException inside GetRecordsFromQb. Its catch
                    ' handler recognises the message and returns without logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty queue means either the producer is still fetching, so this thread
                ' waits, or it has finished and the load is complete.
                If mItemFixedAssetParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemFixedAssetParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    ' Polls every 10 ms rather than blocking, so a cancel is seen within one poll
                    ' interval.
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown moves one block size per dequeue whatever the block's real size.
                ' For example, 1200 records in blocks of 500 give 700, 200, then -300.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' This takes the same lock the producer holds while enqueuing, so Dequeue never
                ' runs during an Enqueue.
                SyncLock mItemFixedAssetParsedQueue
                    itemFixedAssetList = mItemFixedAssetParsedQueue.Dequeue
                End SyncLock
                ' The progress total here is gtotalRecord, which the retrieval thread sets from
                ' the first block's count plus the iterator's remaining count.
                SendResponseToDatabase(itemFixedAssetList)
                ' A new list replaces the written one before the next dequeue, so the dequeued
                ' block is not kept alive or reused.
                itemFixedAssetList = New List(Of ItemFixedAsset)
                ' All three conditions must hold. If blocks are still queued or the thread is
                ' still running, the loop goes on and the empty-queue check above ends it later.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemFixedAssetParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            ' Per-record write errors are logged inside SendResponseToDatabase and do not change
            ' this result.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemFixedAsset Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' The trace is saved with an empty payload, marking where the threaded load failed.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemFixedAsset)
        ' Each block is a new local list, so the list handed to the queue is never touched by this
        ' thread after it is enqueued.
        Try
            ' The True argument starts a new iterator with no ID. This sets gResponse, gRetCount,
            ' gIteratorRemainingCount and gIteratorID for the calls that follow.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The response passes through mResponseQueue and is peeked and dequeued straight away.
            ' Tracing and parsing both use the queued text.
            mResponseQueue.Enqueue(gResponse)
            ' Total is the first block plus what the iterator reports as still pending. For
            ' example, 500 returned with 700 remaining gives 1200.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' Counts the records received so far and drives the loop below.
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' The response text is passed explicitly, so parsing uses the queued copy rather than
            ' whatever gResponse holds at that moment.
            WalkItemFixedAssetQueryRs(_blockList, mResponseQueue.Dequeue)
            ' The block is published under the lock the writing loop also uses before it dequeues.
            SyncLock mItemFixedAssetParsedQueue
                mItemFixedAssetParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                ' On cancel the thread just returns. PopulateBlockMultiThreat sees gCancel itself
                ' and raises CancelEvent.
                Return
            End If
            ' The thread keeps asking for blocks until the received count reaches the total. Using
            ' the example above, 500 + 500 + 200 reaches 1200 after three calls.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' This throttle pauses the thread while more than ten raw responses are waiting.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Continues the same iterator through gIteratorID. Each call replaces gResponse
                ' and gRetCount with the next block's values.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list for each block. Reusing _blockList would change a list the writer may
                ' already have dequeued.
                _blockList = New List(Of ItemFixedAsset)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemFixedAssetQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemFixedAssetParsedQueue
                    mItemFixedAssetParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' CInt throws if gRetCount is not numeric. The catch below then logs it and ends
                ' the thread, and the writer stops once the queue is drained.
                mRecordCount += CInt(gRetCount)
                ' A block of zero records ends the loop even if the total has not been reached.
                ' Its empty list has already been queued and writes nothing.
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                ' Abort and cancel exits are swallowed silently here. Every other exception is
                ' logged and recorded as an error for this table.
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemFixedAsset Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        ' This is the single-threaded version of the block load. Each block is fetched, parsed and
        ' written before the next request goes out.
        Try
            ' gRecordSent restarts at zero, and mRecordCount tracks received records for the loop
            ' condition.
            gRecordSent = 0
            mRecordCount = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Starts a new iterator. gResponse then holds the first block, and gIteratorID names
            ' the iterator for the follow-up calls.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' With no response argument, parsing reads gResponse, which still holds the first
            ' block at this point.
            WalkItemFixedAssetQueryRs(itemFixedAssetList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared only after the first block has been fetched and parsed, so a
            ' failed first request leaves existing rows in place.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemFixedAsset Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' While the first block is written, gtotalRecord is still the count Populate read. It
            ' is replaced by the iterator total only afterwards.
            SendResponseToDatabase(itemFixedAssetList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Integer.Parse throws on non-numeric text, which sends control to the catch below and
            ' returns False.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace here stores the running record count rather than the response text.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            ' For example, 1200 records in blocks of 500 need two more passes after the first:
            ' 1000, then 1200.
            Do While mRecordCount < gtotalRecord
                itemFixedAssetList = New List(Of ItemFixedAsset)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Continues the iterator by ID. gRetCount and gResponse are replaced with the next
                ' block's values.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before the zero check, so an empty block leaves mRecordCount
                ' unchanged and ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                ' Parses gResponse into the fresh list created at the top of this pass.
                WalkItemFixedAssetQueryRs(itemFixedAssetList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemFixedAssetList)
                ' A trace is saved after every block, so the last saved count shows how far the
                ' load got.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemFixedAsset Table. " & ex.Message, gMyName)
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
            ' Refresh fetches changes only and never recreates or empties the table.
            glog.LogEntry(gInfo, "Refreshing ItemFixedAsset Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemFixedAsset Table.")
            ' Progress counters restart for this refresh.
            gRecordSent = 0
            itemFixedAssetList = New List(Of ItemFixedAsset)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions run before the changed records are fetched. HandlesDeletedListFromQB
            ' catches its own errors, so a failure there does not stop the refresh.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means the request failed, and it is reported as an error.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemFixedAsset: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Fills gStatusCode and gStatusMessage from the refresh response for the checks below.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemFixedAsset: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Only status "0" leads to parsing and writing. Any other code ends in the message
            ' logging below.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemFixedAssetQueryRs(itemFixedAssetList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The progress total is the number of parsed changes, not a QuickBooks count.
                gtotalRecord = itemFixedAssetList.Count
                gRecordSent = 0
                ' Unlike Populate, this path never calls OpenDatabaseConnection. The caller must
                ' already have a connection open before RefreshFromQB writes.
                SendResponseToDatabase(itemFixedAssetList)
                Return True
            End If

            ' No matching object is the normal result when nothing changed, so it is logged as
            ' information.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemFixedAsset table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemFixedAsset table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemFixedAsset table. " & gStatusMessage, gMyName)
            End If
            ' Every path that does not write changes returns False, including the benign no-change
            ' case, so callers cannot use False alone to detect errors.
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemFixedAsset table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        ' This method never throws to its caller. Errors are logged and recorded for this table.
        Try
            ' Asks QuickBooks for the list records deleted for this table, and reads the response
            ' status through GetAttributesListDeleted.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Fills gListDeletedRetList, which both loops below go through.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' The items row is removed first, then the itemfixedasset row. These are
                        ' the two tables each record is mirrored into.
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' This runs independently of the delete option: each deleted-record entry can be
                ' stored in the database even when rows are kept.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemFixedAsset table. " & ex.Message, gMyName)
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
            ' UpdateQB pushes database changes to QuickBooks. It reads the marked rows, then
            ' handles each one by its Operation value.
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemFixedAsset table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemFixedAsset table.")
            ' gRecordSent is reset here. The per-operation counters gRecordDeleted, gRecordAdded
            ' and gRecordUpdated are incremented below but not reset in this method.
            gRecordSent = 0
            ' Request IDs start at 1 and go up by one for each record, including failed ones, so
            ' each request in a run carries a different ID.
            Dim _requestID As Integer = 1
            ' Fresh lists collect each request and response XML paired with its ListID, filled by
            ' the add, modify and delete paths.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            itemFixedAssetListToUpd = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Rows are appended in this order, so itemFixedAssetListToUpd holds all refreshes
            ' first and all deletes last, and they are sent to QuickBooks in that order.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("Database queried")

            ' The four totals come from gCurrentTableNameDB's entry in gTableList. They become the
            ' second argument of RecordEvent for each operation.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemFixedAsset In itemFixedAssetListToUpd
                Try
                    ' Every sub-method reads gIDKEYUpdating, RefreshRecords for its lookup and the
                    ' rest for error tagging, so it must be set before the dispatch.
                    gIDKEYUpdating = _record.ListID
                    ' The row's UserData is held here so the refreshed, added or updated record
                    ' written back keeps it.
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
                    ' The ID is incremented on both the success and exception paths, so one failed
                    ' record never shifts the IDs of the others.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemFixedAsset table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' A record that throws is logged with its ListID, and the loop moves to the
                    ' next record.
                    Continue For
                End Try
                ' Cancel is checked after each record, so a record already being sent is finished
                ' before the loop stops.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The trace is saved once, after the whole list, and only on a run that was not
            ' cancelled.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemFixedAsset table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' dataReaderObject is late-bound, so Read and Close resolve at run time for whichever
        ' provider's reader the query helpers return.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemFixedAsset
                ' SetDataFromDB fills the record from the current row, including the Operation
                ' value that UpdateQB dispatches on.
                _record.SetDataFromDB(dataReaderObject)
                itemFixedAssetListToUpd.Add(_record)
            End While
            ' The reader is closed before the next query opens another one on the shared reader
            ' variable.
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemFixedAsset As ItemFixedAsset)
        ' Called from UpdateQB for rows marked "refresh". It depends on gIDKEYUpdating and
        ' gUserData being set by the loop there.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Queries QuickBooks for the single record whose ListID is gIDKEYUpdating.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Warnings count as success. Only an "Error" severity or an empty response fails the
            ' refresh.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemFixedAssetList = New List(Of ItemFixedAsset)
                WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse)
                ' First throws if parsing produced no record. The catch below then logs the error
                ' with the record's ListID.
                itemFixedAssetList.First.UserData = gUserData
                SendResponseToDatabase(itemFixedAssetList)
                ' In this class gOperationResult is always assigned just before
                ' SetOperationFieldListID is called.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemFixedAssetList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found text is logged twice, as a warning and then as an error, and
                ' recorded with NewError.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemFixedAsset is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemFixedAsset Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemFixedAsset As ItemFixedAsset)
        Try
            ' In trial mode no delete is sent, and the method returns before any status or cancel
            ' check.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Sends the delete for this ListID. gResponse, gStatusCode and gStatusMessage then
            ' hold the result.
            DeleteListRecordFromQB(_tempItemFixedAsset.ListID, TableNameQB)
            ' The request XML is read back from gXmlBuilder after the send, so it is the delete
            ' that was just built.
            gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
            ' The logged response joins the raw response with any QuickBooks error text.
            gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                ' Counts successful deletes. The total used in RecordEvent was read from
                ' gTableList in UpdateQB.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemFixedAsset.ListID, gMyName)
                If gRefreshDatabase Then
                    ' The database rows are removed only when gRefreshDatabase is set. Otherwise
                    ' the rows stay and a warning is logged.
                    DeleteRecordRows(_tempItemFixedAsset.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemFixedAsset.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemFixedAsset. Record: " & _tempItemFixedAsset.ListID & ". " & gStatusMessage, gMyName)
                ' Marking the row with "Error" is optional here and depends on
                ' gSetOperationFieldToResult.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' Both tables are cleared by the same ListID, because each item is mirrored into items.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemFixedAsset As ItemFixedAsset, _requestID As Integer)
        ' Called for rows marked "add". _requestID numbers the request header.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Returns "" when the record passes the pre-send checks. Any other text is an error
            ' message, handled in the Else at the end.
            Dim _checkBeforeSend As String = _tempItemFixedAsset.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The header is written into gXmlBuilder before the record body, so the body is
                ' added inside it.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' The same variable is reused. "" means the body was built, and anything else is
                ' the build error text.
                _checkBeforeSend = _tempItemFixedAsset.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, _checkBeforeSend))
                    ' A build error always marks the row "Error", unlike the pre-check failure
                    ' below, which depends on gSetOperationFieldToResult.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The request is sent and gResponse is replaced with QuickBooks' reply.
                ' GetAttributesFromAddRs then reads its status.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' Any QuickBooks error text forces "Error", whatever the severity says.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gResponse))
                ' Warnings count as a successful add, as in RefreshRecords.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' The old row is keyed by the ListID from the database, while QuickBooks
                    ' assigns its own. The old rows are deleted and the returned record is written
                    ' in their place.
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemFixedAsset.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemFixedAssetList = New List(Of ItemFixedAsset)
                        ' The True flag makes parsing look for ItemFixedAssetAddRs instead of a
                        ' query response.
                        WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, True)
                        itemFixedAssetList.First.UserData = gUserData
                        SendResponseToDatabase(itemFixedAssetList)
                        gOperationResult = "Added"
                        ' The operation field is set on the new ListID that QuickBooks returned,
                        ' since the old key's row was just deleted.
                        SetOperationFieldListID(TableNameDB, itemFixedAssetList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    End If
                Else
                    ' A failed add always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemFixedAsset. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemFixedAsset table. ListID: " & _tempItemFixedAsset.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemFixedAsset As ItemFixedAsset, _requestID As Integer)
        ' Called for rows marked "update". The EditSequence on _tempItemFixedAsset must be current
        ' or QuickBooks answers 3200.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' An empty result passes the pre-send checks. Any other text is handled in the outer
            ' Else.
            Dim _checkBeforeSend As String = _tempItemFixedAsset.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' Each pass rebuilds the whole request with the same request ID and the record's
                ' latest EditSequence, and only a 3200 status repeats the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemFixedAsset.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemFixedAsset)
                    ' The False, True flags parse ItemFixedAssetModRs. The EditSequence of its
                    ' first record replaces the stale one before the next pass.
                    WalkItemFixedAssetQueryRs(_modRs, gResponse, False, True)
                    _tempItemFixedAsset.EditSequence = _modRs.First.EditSequence
                Loop
                ' After the loop, gResponse holds the last reply, which is the one that is logged
                ' and judged below.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the refresh branch, so both the refresh and the
                    ' flag-only branch mark the row "Updated".
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemFixedAssetList = New List(Of ItemFixedAsset)
                        ' The modify response carries the updated record. Writing it back keeps
                        ' the database EditSequence in line for the next edit.
                        WalkItemFixedAssetQueryRs(itemFixedAssetList, gResponse, False, True)
                        itemFixedAssetList.First.UserData = gUserData
                        SendResponseToDatabase(itemFixedAssetList)
                        SetOperationFieldListID(TableNameDB, itemFixedAssetList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    End If
                Else
                    ' A failed modify always marks the row "Error".
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemFixedAsset. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' On a pre-check failure the request list receives whatever gXmlBuilder last held,
                ' paired with the check's error text.
                gRequestXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemFixedAsset.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemFixedAsset table. ListID: " & _tempItemFixedAsset.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemFixedAsset.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemFixedAsset table. ListID:" & _tempItemFixedAsset.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_itemFixedAssetList As List(Of ItemFixedAsset))
        ' Shared by all load, refresh and write-back paths. Whether a row is inserted or updated
        ' is left to WriteRow.
        For Each _record As ItemFixedAsset In _itemFixedAssetList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The counter goes up before the write, so a record whose write throws is still
                ' counted as sent.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemFixedAsset")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The last argument is True when the user-data field is supported, when
                ' gAppendData is "", or when the table already has records. WriteRow returning
                ' True is counted as an update and False as an insert.
                If WriteRow(TableNameDB, "ListID", ItemFixedAssetColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. ItemFixedAsset ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        'each item is mirrored into the shared items table
        For Each _record As ItemFixedAsset In _itemFixedAssetList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The items row carries only the ListID, name, source table name, bar code and
                ' ExternalGUID.
                WriteItemsRow(_record.ListID, _record.Name, TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the itemfixedasset table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemFixedAssetColumns(_row As ItemFixedAsset) As List(Of String())
        ' Every value is passed as a string and the kind letter tells WriteRow how to treat it.
        ' LSData is computed from TimeCreated and TimeModified rather than read from the response.
        Return New List(Of String()) From {
            New String() {"ListID", "t", _row.ListID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"Name", "t", _row.Name},
            New String() {"BarCodeValue", "t", _row.BarCodeValue},
            New String() {"AssignEvenIfUsed", "b", _row.AssignEvenIfUsed},
            New String() {"AllowOverride", "b", _row.AllowOverride},
            New String() {"IsActive", "b", _row.IsActive},
            New String() {"AcquiredAs", "t", _row.AcquiredAs},
            New String() {"PurchaseDesc", "t", _row.PurchaseDesc},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"PurchaseDate", "d", _row.PurchaseDate},
            New String() {"PurchaseCost", "n", _row.PurchaseCost},
            New String() {"VendorOrPayeeName", "t", _row.VendorOrPayeeName},
            New String() {"AssetAccountRef_ListID", "t", _row.AssetAccountRef_ListID},
            New String() {"AssetAccountRef_FullName", "t", _row.AssetAccountRef_FullName},
            New String() {"FixedAssetSalesInfo_SalesDesc", "t", _row.FixedAssetSalesInfo_SalesDesc},
            New String() {"FixedAssetSalesInfo_SalesDate", "d", _row.FixedAssetSalesInfo_SalesDate},
            New String() {"FixedAssetSalesInfo_SalesPrice", "n", _row.FixedAssetSalesInfo_SalesPrice},
            New String() {"FixedAssetSalesInfo_SalesExpense", "n", _row.FixedAssetSalesInfo_SalesExpense},
            New String() {"AssetDesc", "t", _row.AssetDesc},
            New String() {"Location", "t", _row.Location},
            New String() {"PONumber", "t", _row.PONumber},
            New String() {"SerialNumber", "t", _row.SerialNumber},
            New String() {"WarrantyExpDate", "d", _row.WarrantyExpDate},
            New String() {"Notes", "t", _row.Notes},
            New String() {"AssetNumber", "t", _row.AssetNumber},
            New String() {"CostBasis", "n", _row.CostBasis},
            New String() {"YearEndAccumulatedDepreciation", "n", _row.YearEndAccumulatedDepreciation},
            New String() {"YearEndBookValue", "n", _row.YearEndBookValue},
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
    'Parses the ItemFixedAssetQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemFixedAssetList.
    Private Sub WalkItemFixedAssetQueryRs(_itemFixedAssetList As List(Of ItemFixedAsset), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        ' Parse errors are logged and recorded here and never thrown, so callers go on with
        ' whatever records were added before the failure.
        Try
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
            ' response.
            xmldoc.XmlResolver = Nothing
            ' An empty argument falls back to gResponse, so the caller must make sure gResponse
            ' holds the intended reply.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' If both flags are set, _AddRs wins, because it is tested first.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemFixedAssetAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemFixedAssetModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemFixedAssetQueryRs")
            End If
            ' A response without the expected element leaves the list unchanged and reports no
            ' error.
            If nodelist.Count > 0 Then
                ' gResponseNode is a shared global. Any later reader sees the node of the most
                ' recent parse.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The leading "//" makes the XPath search from the document root, so it matches
                ' every ItemFixedAssetRet in the whole response, not only those under
                ' gResponseNode.
                Dim ListItemFixedAssetRet As XmlNodeList = gResponseNode.SelectNodes("//ItemFixedAssetRet")
                For rCtr As Integer = 0 To ListItemFixedAssetRet.Count - 1
                    If gCancel Then Exit Sub
                    ' Records are added in document order, and one bad record is caught inside
                    ' WalkItemFixedAssetRet without stopping the rest.
                    WalkItemFixedAssetRet(ListItemFixedAssetRet.Item(rCtr), _itemFixedAssetList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemFixedAsset Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemFixedAssetQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemFixedAssetRet into a ItemFixedAsset and adds it to the list. A missing element leaves its field "".
    Private Sub WalkItemFixedAssetRet(ByVal ItemFixedAssetRet As XmlNode, _itemFixedAssetList As List(Of ItemFixedAsset))
        Try
            If gCancel Then Exit Sub
            ' A Nothing node adds no record to the list.
            If ItemFixedAssetRet Is Nothing Then Exit Sub
            Dim _record As New ItemFixedAsset
            With _record
                ' Each element is read only when present, so an absent element never overwrites
                ' the record's initial value.
                If ItemFixedAssetRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemFixedAssetRet.SelectSingleNode("./ListID").InnerText
                ' All dates and times go through DateTimeFromQBToDB before storage, which is why
                ' the column list types them "d".
                If ItemFixedAssetRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemFixedAssetRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemFixedAssetRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemFixedAssetRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemFixedAssetRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemFixedAssetRet.SelectSingleNode("./EditSequence").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemFixedAssetRet.SelectSingleNode("./Name").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemFixedAssetRet.SelectSingleNode("./BarCodeValue").InnerText
                ' AssignEvenIfUsed and AllowOverride, though listed as columns, are never read
                ' from the response here and keep the record's initial values.
                If ItemFixedAssetRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemFixedAssetRet.SelectSingleNode("./IsActive").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./AcquiredAs") IsNot Nothing Then .AcquiredAs = ItemFixedAssetRet.SelectSingleNode("./AcquiredAs").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./PurchaseDesc") IsNot Nothing Then .PurchaseDesc = ItemFixedAssetRet.SelectSingleNode("./PurchaseDesc").InnerText
                ' Nested reference elements are flattened into underscore-named fields that match
                ' the column names in ItemFixedAssetColumns.
                If ItemFixedAssetRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemFixedAssetRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemFixedAssetRet.SelectSingleNode("./ClassRef/FullName").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./PurchaseDate") IsNot Nothing Then .PurchaseDate = DateTimeFromQBToDB(ItemFixedAssetRet.SelectSingleNode("./PurchaseDate").InnerText)
                ' Amounts are stored as the response's text. Conversion happens when WriteRow
                ' handles the "n" column kind.
                If ItemFixedAssetRet.SelectSingleNode("./PurchaseCost") IsNot Nothing Then .PurchaseCost = ItemFixedAssetRet.SelectSingleNode("./PurchaseCost").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./VendorOrPayeeName") IsNot Nothing Then .VendorOrPayeeName = ItemFixedAssetRet.SelectSingleNode("./VendorOrPayeeName").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/ListID") IsNot Nothing Then .AssetAccountRef_ListID = ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/ListID").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/FullName") IsNot Nothing Then .AssetAccountRef_FullName = ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/FullName").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDesc") IsNot Nothing Then .FixedAssetSalesInfo_SalesDesc = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDesc").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDate") IsNot Nothing Then .FixedAssetSalesInfo_SalesDate = DateTimeFromQBToDB(ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDate").InnerText)
                If ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesPrice") IsNot Nothing Then .FixedAssetSalesInfo_SalesPrice = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesPrice").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesExpense") IsNot Nothing Then .FixedAssetSalesInfo_SalesExpense = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesExpense").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./AssetDesc") IsNot Nothing Then .AssetDesc = ItemFixedAssetRet.SelectSingleNode("./AssetDesc").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./Location") IsNot Nothing Then .Location = ItemFixedAssetRet.SelectSingleNode("./Location").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./PONumber") IsNot Nothing Then .PONumber = ItemFixedAssetRet.SelectSingleNode("./PONumber").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = ItemFixedAssetRet.SelectSingleNode("./SerialNumber").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./WarrantyExpDate") IsNot Nothing Then .WarrantyExpDate = DateTimeFromQBToDB(ItemFixedAssetRet.SelectSingleNode("./WarrantyExpDate").InnerText)
                If ItemFixedAssetRet.SelectSingleNode("./Notes") IsNot Nothing Then .Notes = ItemFixedAssetRet.SelectSingleNode("./Notes").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./AssetNumber") IsNot Nothing Then .AssetNumber = ItemFixedAssetRet.SelectSingleNode("./AssetNumber").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./CostBasis") IsNot Nothing Then .CostBasis = ItemFixedAssetRet.SelectSingleNode("./CostBasis").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./YearEndAccumulatedDepreciation") IsNot Nothing Then .YearEndAccumulatedDepreciation = ItemFixedAssetRet.SelectSingleNode("./YearEndAccumulatedDepreciation").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./YearEndBookValue") IsNot Nothing Then .YearEndBookValue = ItemFixedAssetRet.SelectSingleNode("./YearEndBookValue").InnerText
                If ItemFixedAssetRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemFixedAssetRet.SelectSingleNode("./ExternalGUID").InnerText
                ' The DataExtRet nodes and the fifteen CustomField properties go to
                ' SetCustomFieldByTableNameQB, which handles custom fields for this table name.
                If ItemFixedAssetRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemFixedAssetRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' The record is added even if only some fields were present. A record that throws
            ' part-way is not added.
            _itemFixedAssetList.Add(_record)
        Catch ex As Exception
            ' Only the exception message is logged, without the record's ListID, since the record
            ' may not have been read yet.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemFixedAssetRet", ex.Message)
        End Try
    End Sub

End Class
