Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the iteminventoryassembly table and its child tables (iteminventoryassemblylineret)
''' in step with QuickBooks ItemInventoryAssembly records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemInventoryAssemblies
    'list of ItemInventoryAssembly records parsed from QuickBooks
    Public itemInventoryAssemblyList As New List(Of ItemInventoryAssembly)
    'list of ItemInventoryAssembly records read from the database to send to QuickBooks
    Public itemInventoryAssemblyListToUpd As New List(Of ItemInventoryAssembly)

    Public Const TableNameQB As String = "ItemInventoryAssembly"
    Public Const TableNameDB As String = "iteminventoryassembly"
    Public Const EnumTableName As qbTableName = qbTableName.ItemInventoryAssembly
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    'Counts the records received from QuickBooks during a block populate
    Private mRecordCount As Integer = 0

    ' Events to communicate with the application front-end
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ChildTableEvent(_TableName As String)
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    Private mItemInventoryAssemblyParsedQueue As New Queue(Of List(Of ItemInventoryAssembly))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' Each stage below is separated by a gCancel check, so a cancel from the front end
            ' takes effect between requests, parsing and writing rather than in the middle of one.
            glog.LogEntry(gInfo, "Populating ItemInventoryAssembly Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemInventoryAssembly Table.")
            ' Resetting gRecordSent makes the progress reported by SendResponseToDatabase through
            ' RecordEvent start from 1 for this run.
            gRecordSent = 0
            itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves QuickBooks' record count as text in gRetCount. A count of "0"
            ' skips both the request and the write and drops straight to the message check at the
            ' end, which returns True.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' If gRetCount does not parse as an integer, TryParse fails and the code falls
                ' through to the single-request path. It does the same when the count is at most
                ' AmountRecordsPerQuery. For example, with AmountRecordsPerQuery 500, a count of
                ' 1200 goes to a block method and a count of 300 goes to the one-request path
                ' below.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between overlapping retrieval and
                        ' writing on two threads, or fetching and writing each block in turn on
                        ' this thread. Either way the block method's result is returned directly,
                        ' so nothing below runs for large tables.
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
                ' After the request, the response text is expected in gResponse. An empty
                ' gResponse is treated as no reply, and gStatusMessage is what gets logged.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemInventoryAssembly: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status of the response into the status globals. This
                ' method treats code "-1" as a hard failure and "0" as records to write. Any other
                ' code falls through to the message check at the end.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemInventoryAssembly: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The raw response is traced before parsing, so it is kept even if parsing
                    ' fails.
                    TracePopulateSave(TableNameQB)
                    ' No response string is passed, so the walker parses gResponse, the response
                    ' just received.
                    WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList)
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
                    ' SendResponseToDatabase expects an open connection, so opening it must
                    ' succeed first. A failure raises CancelEvent, so the front end stops just as
                    ' it would on a user cancel.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemInventoryAssembly Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The progress total is the number of records parsed, not gRetCount. With 40
                    ' records parsed, RecordEvent goes from 1/40 to 40/40.
                    gtotalRecord = itemInventoryAssemblyList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemInventoryAssemblyList)
                    Return True
                End If
            End If

            ' This point is reached when the count was "0", or when the status code was neither
            ' "0" nor "-1". These two messages are logged as info and all other messages as a
            ' warning. Both branches return True, so an empty or unsupported table does not fail
            ' the run.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemInventoryAssembly is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemInventoryAssembly Table. " & gStatusMessage, gMyName)
            End If
            Return True
        Catch ex As Exception
            ' Any exception in the steps above ends here. It is logged, recorded through NewError
            ' against TableNameQB, and reported as False.
            glog.LogEntry(gError, "Error Populating ItemInventoryAssembly Table. " & ex.Message, gMyName)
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
        Try
            ' The queues and the received count are replaced on each call, so blocks left from an
            ' earlier run are never written again.
            mResponseQueue = New Queue(Of String)
            mItemInventoryAssemblyParsedQueue = New Queue(Of List(Of ItemInventoryAssembly))
            mRecordCount = 0
            itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table reset happens on this thread before the retrieval thread starts, so no
            ' block can be queued before the reset finishes.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' The retrieval thread starts before the database connection is opened, so querying
            ' QuickBooks overlaps with opening the connection and with every later write.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemInventoryAssembly Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The writing loop polls the parsed queue. When the queue is empty it sleeps 10 ms and
            ' checks again. It leaves only once the retrieval thread has ended and nothing is
            ' queued, so a block queued just before the thread ends is still written.
            While True
                If gCancel Then
                    ' On cancel the retrieval thread is aborted. Its catch block recognises the
                    ' abort message and returns without logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If mItemInventoryAssemblyParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemInventoryAssemblyParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown starts from the count Populate read and drops by one block size
                ' before each write. With 1200 records and AmountRecordsPerQuery 500, it reads
                ' 700, 200 and then -300 after the third block. The retrieval thread later
                ' overwrites gtotalRecord, but remainingRecords was copied at the start and does
                ' not follow it.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Dequeue runs under the same lock the retrieval thread holds for Enqueue, because
                ' both threads touch the queue at once.
                SyncLock mItemInventoryAssemblyParsedQueue
                    itemInventoryAssemblyList = mItemInventoryAssemblyParsedQueue.Dequeue
                End SyncLock
                ' The writes report progress against gtotalRecord. After the first block this
                ' holds the total computed by the retrieval thread.
                SendResponseToDatabase(itemInventoryAssemblyList)
                ' The field is pointed at a new empty list, so it never keeps a reference to a
                ' block that has already been written.
                itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
                ' This is a second exit test after a write: countdown used up, thread ended and
                ' queue empty. If the countdown never reaches zero, the empty-queue branch above
                ' ends the loop instead.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemInventoryAssemblyParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemInventoryAssembly Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' An empty trace is saved for this table so the failed run is visible in the trace
            ' output.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemInventoryAssembly)
        Try
            ' The first call opens a QuickBooks iterator (True, with no iterator ID). It leaves
            ' the response in gResponse, the block size in gRetCount, the count still to come in
            ' gIteratorRemainingCount, and the iterator ID in gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The response passes through mResponseQueue: it is peeked for the trace and then
            ' dequeued for parsing. Only this thread uses mResponseQueue.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first block plus what the iterator reports as remaining; 500 + 700
            ' gives 1200. This overwrites the gtotalRecord that the writing thread's progress
            ' events use.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' mRecordCount counts records received from QuickBooks, not records written. Writing
            ' progress is tracked separately, through gRecordSent.
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemInventoryAssemblyQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mItemInventoryAssemblyParsedQueue
                mItemInventoryAssemblyParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Blocks are requested until the received count reaches the total, unless a cancel or
            ' an empty block ends the loop first.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Back-pressure: this thread waits in 100 ms steps while more than 10 raw
                ' responses are queued.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Each continuation passes gIteratorID from the previous call, so QuickBooks
                ' returns the next block of the same iterator.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list is made for every block, because the previous list object now belongs
                ' to the parsed queue and the writing thread.
                _blockList = New List(Of ItemInventoryAssembly)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemInventoryAssemblyQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemInventoryAssemblyParsedQueue
                    mItemInventoryAssemblyParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The block size is added after the block is queued. An empty block also ends the
                ' loop, so a total that overstates the real records cannot keep the thread asking
                ' forever. For example, with a total of 1200, blocks of 500, 500 and then 0 stop
                ' at 1000.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                ' An abort from the writing thread, or a cancel, surfaces here and ends the thread
                ' quietly. Any other error is logged. The thread then ends, and the writer loop
                ' sees IsAlive False and stops once the queue is empty.
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemInventoryAssembly Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first request opens the iterator without an ID. Later requests continue it
            ' through gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed from gResponse before the table is reset. A parse failure
            ' is therefore known before any rows are deleted.
            WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reset uses the same rule as Populate and runs once, before the first block is
            ' written. Later blocks are appended to the table it leaves.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemInventoryAssembly Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Progress for this first block uses gtotalRecord as Populate set it from the record
            ' count. The iterator total computed just below replaces it for the following blocks.
            SendResponseToDatabase(itemInventoryAssemblyList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount now holds the first block's size, and the loop runs while it is below
            ' the total. With 500 + 700 = 1200, the next blocks of 500 and 200 bring it to 1200
            ' and end the loop.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace saved after each block carries the running received count as its text.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                ' A new list is made per block so the records just written are not sent to the
                ' database again.
                itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The block size is counted before parsing. A block of 0 records ends the loop
                ' without parsing or writing anything, even if the total has not been reached.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemInventoryAssemblyList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemInventoryAssembly Table. " & ex.Message, gMyName)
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
            glog.LogEntry(gInfo, "Refreshing ItemInventoryAssembly Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemInventoryAssembly Table.")
            gRecordSent = 0
            itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are applied before the changed records are fetched. Errors in that step
            ' are caught inside HandlesDeletedListFromQB, so the refresh request below still runs.
            HandlesDeletedListFromQB()
            ' The refresh response is checked the same way as in Populate: empty means failure,
            ' status "-1" is an error, and status "0" means records to write.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemInventoryAssembly: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Unlike Populate, this method neither resets the table nor opens a connection.
            ' SendResponseToDatabase relies on a connection that is already open.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemInventoryAssembly: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                ' The changed records are parsed from gResponse, and each one then overwrites its
                ' row matched by ListID.
                WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress is reported against the number of changed records parsed; for 12
                ' changes, from 1/12 to 12/12.
                gtotalRecord = itemInventoryAssemblyList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemInventoryAssemblyList)
                Return True
            End If

            ' The first two messages mean there is nothing to bring in and are logged as info. Any
            ' other message is logged as an error. All three cases return False, so a caller
            ' cannot tell "no changes" from a failure by the result alone.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemInventoryAssembly table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemInventoryAssembly table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemInventoryAssembly table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemInventoryAssembly table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        Try
            ' Deleted list records are queried for this table. GetAttributesListDeleted sets
            ' gStatusCode, and any code other than "0" skips both branches without logging.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' WalkListDeletedRetQueryRs fills gListDeletedRetList, which both loops below
                ' read.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' recordDeleted starts True and is passed to the main-table delete. The
                    ' ListDeleted log entry is written only when it is still True afterwards.
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' For each deleted ListID, the child lines go first, then the shared items
                        ' row (passed False), then the main row.
                        DeleteChildRecordFromDB("iteminventoryassemblylineret", ld.ListID)
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' This flag is independent of gDeleteDeletedRecordsFromDatabase. Both can be on,
                ' so a deletion can remove the rows and also be recorded through
                ' SendListDeletedRecordsToDatabase.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so the calling refresh goes on with
            ' its own request.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemInventoryAssembly table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (iteminventoryassemblylineret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemInventoryAssembly table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemInventoryAssembly table.")
            gRecordSent = 0
            ' The request ID starts at 1 and goes up by one for every record, failures included,
            ' so each record's request carries its own number.
            Dim _requestID As Integer = 1
            ' The request and response logs start empty on each run. Each entry pairs a record's
            ' ListID with the XML text that was sent or received for it.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            itemInventoryAssemblyListToUpd = New List(Of ItemInventoryAssembly)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' All four readers feed one list in this order, so refreshes run first and deletes
            ' last. A row returned by two readers appears in the list twice and is processed
            ' twice.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Child lines are read for every record, whatever its operation, and attached before
            ' anything is sent to QuickBooks. Each child reader is closed before the next record's
            ' reader is opened.
            For Each _record As ItemInventoryAssembly In itemInventoryAssemblyListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("iteminventoryassemblylineret", _record.ListID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New ItemInventoryAssemblyLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.itemInventoryAssemblyLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The per-table counts are taken from the gTableList entry for gCurrentTableNameDB.
            ' They serve as the totals in the RecordEvent progress of the add, update and delete
            ' paths.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemInventoryAssembly In itemInventoryAssemblyListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch because the operation
                    ' methods read these globals. RefreshRecords queries by gIDKEYUpdating, and
                    ' the add, update and refresh paths copy gUserData into the record written
                    ' back.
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
                    _requestID = _requestID + 1
                Catch ex As Exception
                    ' A failure on one record still advances the request ID, is logged with its
                    ' ListID, and moves to the next record. Continue For skips the cancel check
                    ' for that record only.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemInventoryAssembly table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved once, after every record has been tried.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemInventoryAssembly table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' _reader is typed Object, so Read and Close are late-bound and work with whichever
        ' provider's reader the Get...ByTableName helpers return. The shared dataReaderObject
        ' field holds it while it is read.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemInventoryAssembly
                _record.SetDataFromDB(dataReaderObject)
                itemInventoryAssemblyListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemInventoryAssembly As ItemInventoryAssembly)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' One record is queried by ListID. The status globals are then read from its response.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs a severity other than "Error" and a non-empty response, so a warning
            ' severity still counts as success.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
                WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList, gResponse)
                ' If the response holds no record, First throws and the catch below logs the
                ' failure. Otherwise the record's UserData is replaced by the value read from the
                ' database, so the refresh keeps it.
                itemInventoryAssemblyList.First.UserData = gUserData
                SendResponseToDatabase(itemInventoryAssemblyList)
                ' gOperationResult is set before the row is marked, because the result reaches
                ' SetOperationFieldListID through this global.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemInventoryAssemblyList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning entry, and the error entry and NewError
                ' below are still written for the same record.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemInventoryAssembly is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemInventoryAssembly Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemInventoryAssembly table. ListID:" & _tempItemInventoryAssembly.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemInventoryAssembly As ItemInventoryAssembly)
        Try
            ' In trial mode the method returns before any request is sent. Only a warning is
            ' logged, with no error record and no change to the row.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteListRecordFromQB(_tempItemInventoryAssembly.ListID, TableNameQB)
            ' The request and the response are logged whether or not the delete succeeded. The
            ' response entry joins gResponse with gResponseQBError.
            gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gResponse & gResponseQBError))
            ' Status "0" is success. gRecordDeleted is reported against gRecordDeleteCount; 3 of 5
            ' deletes done shows as 3/5.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemInventoryAssembly.ListID, gMyName)
                ' With gRefreshDatabase the record's rows are removed from the database. Without
                ' it the row stays as it is and only QuickBooks changes.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempItemInventoryAssembly.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemInventoryAssembly.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemInventoryAssembly. Record: " & _tempItemInventoryAssembly.ListID & ". " & gStatusMessage, gMyName)
                ' On failure the row is marked "Error" only when gSetOperationFieldToResult is on.
                ' An error record is always created.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemInventoryAssembly table. ListID:" & _tempItemInventoryAssembly.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' Rows are removed by ListID: the main row, then its child lines, then its shared items
        ' row. Unlike the deleted-list path, no flag argument is passed.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteChildRecordFromDB("iteminventoryassemblylineret", _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemInventoryAssembly As ItemInventoryAssembly, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns "" when the record can be sent, and otherwise the text
            ' of the problem. That text becomes the logged response and the error message.
            Dim _checkBeforeSend As String = _tempItemInventoryAssembly.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The request is built as header, then body from BuildXml_AddRq, then footer, in
                ' that order. BuildXml_AddRq also returns "" on success and error text otherwise.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempItemInventoryAssembly.BuildXml_AddRq()
                ' A body-building error always marks the row "Error", whatever
                ' gSetOperationFieldToResult says. The pre-check failure further down marks it
                ' only when that flag is on.
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built request and returns the response text.
                ' GetAttributesFromAddRs then reads the add response's status into the globals.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' Any QuickBooks error text forces the result to "Error". Otherwise the result is
                ' the status severity.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request and response are logged after sending, paired with the database's
                ' ListID rather than the new one.
                gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemInventoryAssembly.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
                        WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList, gResponse, True)
                        itemInventoryAssemblyList.First.UserData = gUserData
                        SendResponseToDatabase(itemInventoryAssemblyList)
                        gOperationResult = "Added"
                        ' The row is marked under the new ListID, because the row under the
                        ' database's ListID was just removed.
                        SetOperationFieldListID(TableNameDB, itemInventoryAssemblyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                    End If
                Else
                    ' A send failure always records an error and marks the row "Error".
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemInventoryAssembly. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemInventoryAssembly table. ListID: " & _tempItemInventoryAssembly.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemInventoryAssembly table. ListID:" & _tempItemInventoryAssembly.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemInventoryAssembly As ItemInventoryAssembly, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _checkBeforeSend As String = _tempItemInventoryAssembly.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The loop sends the request with the same _requestID each time. It repeats only
                ' while the status code is "3200", taking the EditSequence from each such response
                ' before building the request again.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemInventoryAssembly.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemInventoryAssembly)
                    ' The response is parsed as a modify response (fourth argument True). If it
                    ' holds no record, First throws and the catch below handles it.
                    WalkItemInventoryAssemblyQueryRs(_modRs, gResponse, False, True)
                    _tempItemInventoryAssembly.EditSequence = _modRs.First.EditSequence
                Loop
                ' The severity-based result set here is replaced by "Updated" on success just
                ' below. It stays only on the failure path, where it is set to "Error" again
                ' anyway.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the final request and response are logged. Attempts repeated because of
                ' status "3200" are not.
                gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemInventoryAssemblyList = New List(Of ItemInventoryAssembly)
                        ' The modify response's record replaces the database row matched by
                        ' ListID, keeping the UserData read from the database. Its child lines are
                        ' rewritten when sub-tables are populated.
                        WalkItemInventoryAssemblyQueryRs(itemInventoryAssemblyList, gResponse, False, True)
                        itemInventoryAssemblyList.First.UserData = gUserData
                        SendResponseToDatabase(itemInventoryAssemblyList)
                        SetOperationFieldListID(TableNameDB, itemInventoryAssemblyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        ' Without gRefreshDatabase the row is marked "Updated" only when
                        ' gSetOperationFieldToResult is on; the row's data stays as read.
                        SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemInventoryAssembly. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemInventoryAssembly.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemInventoryAssembly table. ListID: " & _tempItemInventoryAssembly.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemInventoryAssembly.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemInventoryAssembly table. ListID:" & _tempItemInventoryAssembly.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Public Sub SendResponseToDatabase(_itemInventoryAssemblyList As List(Of ItemInventoryAssembly))
        ' The list is walked three times: main rows, then child rows, then items rows. A cancel in
        ' any pass leaves the method, so records already given main rows may lack their child or
        ' items rows.
        For Each _record As ItemInventoryAssembly In _itemInventoryAssemblyList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent goes up before the write, so records that fail still count toward
                ' the progress shown.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemInventoryAssembly")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The last argument is True when gSupportUserDataField is set, gAppendData is "",
                ' or the table already had records. It is False only when all three fail, as after
                ' a "del" reset. WriteRow's result decides whether the row counts as updated or
                ' added.
                If WriteRow(TableNameDB, "ListID", ItemInventoryAssemblyColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. ItemInventoryAssembly ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        If gSupportSubTablesPopulate Then
            For Each _record As ItemInventoryAssembly In _itemInventoryAssemblyList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The record's child lines are deleted by parent ListID before being written
                    ' again. A line removed in QuickBooks therefore disappears, and a record with
                    ' no lines ends with none.
                    DeleteChildRecordFromDB("iteminventoryassemblylineret", _record.ListID)
                    If _record.itemInventoryAssemblyLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("ItemInventoryAssemblyLine")
                        RaiseEvent StatusEvent("Sending to database: ItemInventoryAssemblyLine")
                        Dim _count0 As Integer = 0
                        For Each _line As ItemInventoryAssemblyLineRet In _record.itemInventoryAssemblyLineRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.itemInventoryAssemblyLineRetList.Count)
                            ' Child rows are written with no key column and False, and the delete
                            ' just above removes the old lines first.
                            WriteRow("iteminventoryassemblylineret", "", ItemInventoryAssemblyLineRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, "Error Populating database child tables. ItemInventoryAssembly ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
        'each item is mirrored into the shared items table
        For Each _record As ItemInventoryAssembly In _itemInventoryAssemblyList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The items row takes FullName, or Name when FullName is "". A record with
                ' FullName "" and Name "Kit A" is stored as "Kit A".
                WriteItemsRow(_record.ListID, If(_record.FullName <> "", _record.FullName, _record.Name), TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the iteminventoryassembly table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemInventoryAssemblyColumns(_row As ItemInventoryAssembly) As List(Of String())
        ' ListID comes first and is the column WriteRow matches on. LSData is not a field of the
        ' record but is computed by LSDataValue from TimeCreated and TimeModified at write time.
        Return New List(Of String()) From {
            New String() {"ListID", "t", _row.ListID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"Name", "t", _row.Name},
            New String() {"FullName", "t", _row.FullName},
            New String() {"IsActive", "b", _row.IsActive},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"ParentRef_ListID", "t", _row.ParentRef_ListID},
            New String() {"ParentRef_FullName", "t", _row.ParentRef_FullName},
            New String() {"Sublevel", "i", _row.Sublevel},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"UnitOfMeasureSetRef_ListID", "t", _row.UnitOfMeasureSetRef_ListID},
            New String() {"ForceUOMChange", "b", _row.ForceUOMChange},
            New String() {"UnitOfMeasureSetRef_FullName", "t", _row.UnitOfMeasureSetRef_FullName},
            New String() {"ManufacturerPartNumber", "t", _row.ManufacturerPartNumber},
            New String() {"IsTaxIncluded", "b", _row.IsTaxIncluded},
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
            New String() {"BuildPoint", "n", _row.BuildPoint},
            New String() {"QuantityOnHand", "n", _row.QuantityOnHand},
            New String() {"TotalValue", "n", _row.TotalValue},
            New String() {"InventoryDate", "d", _row.InventoryDate},
            New String() {"Max", "n", _row.Max},
            New String() {"AverageCost", "n", _row.AverageCost},
            New String() {"QuantityOnOrder", "n", _row.QuantityOnOrder},
            New String() {"QuantityOnSalesOrder", "n", _row.QuantityOnSalesOrder},
            New String() {"AssignEvenIfUsed", "b", _row.AssignEvenIfUsed},
            New String() {"AllowOverride", "b", _row.AllowOverride},
            New String() {"BarCodeValue", "t", _row.BarCodeValue},
            New String() {"ClearItemsInGroup", "b", _row.ClearItemsInGroup},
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

    'Columns of the iteminventoryassemblylineret table for one line.
    Private Function ItemInventoryAssemblyLineRetColumns(_row As ItemInventoryAssemblyLineRet) As List(Of String())
        ' PARENT_IDKEY ties each line to its parent's ListID. A SeqNum of -1 becomes "" and, being
        ' kind k, is written only when set; parsed lines carry 1, 2, 3 and so on.
        Return New List(Of String()) From {
            New String() {"ItemInventoryRef_ListID", "t", _row.ItemInventoryRef_ListID},
            New String() {"ItemInventoryRef_FullName", "t", _row.ItemInventoryRef_FullName},
            New String() {"Quantity", "n", _row.Quantity},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the ItemInventoryAssemblyQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemInventoryAssemblyList.
    Private Sub WalkItemInventoryAssemblyQueryRs(_itemInventoryAssemblyList As List(Of ItemInventoryAssembly), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel already set skips parsing, and the list is left as it was.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no XmlResolver, LoadXml does not fetch external DTDs or entities named in the
            ' response.
            xmldoc.XmlResolver = Nothing
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs is checked first, so it wins if both flags are True. With neither flag set,
            ' the query response element is used.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryAssemblyAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryAssemblyModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemInventoryAssemblyQueryRs")
            End If
            ' If the response has no element of that name, the list is left unchanged and no error
            ' is logged.
            If nodelist.Count > 0 Then
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The path starts with "//", so it is evaluated from the document root. It
                ' therefore finds every ItemInventoryAssemblyRet in the whole response, not only
                ' those under gResponseNode.
                Dim ListItemInventoryAssemblyRet As XmlNodeList = gResponseNode.SelectNodes("//ItemInventoryAssemblyRet")
                For rCtr As Integer = 0 To ListItemInventoryAssemblyRet.Count - 1
                    If gCancel Then Exit Sub
                    ' Each Ret is parsed on its own, so a failure inside one is caught in
                    ' WalkItemInventoryAssemblyRet and the remaining Rets are still parsed.
                    WalkItemInventoryAssemblyRet(ListItemInventoryAssemblyRet.Item(rCtr), _itemInventoryAssemblyList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemInventoryAssembly Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemInventoryAssemblyQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemInventoryAssemblyRet into a ItemInventoryAssembly with its lines and adds it to the list. A missing element leaves its field "".
    Public Sub WalkItemInventoryAssemblyRet(ByVal ItemInventoryAssemblyRet As XmlNode, _itemInventoryAssemblyList As List(Of ItemInventoryAssembly))
        Try
            If gCancel Then Exit Sub
            ' A Nothing node adds nothing to the list, and no error is logged.
            If ItemInventoryAssemblyRet Is Nothing Then Exit Sub
            Dim _record As New ItemInventoryAssembly
            With _record
                ' ListID is read first because the child lines parsed below copy it as their
                ' parent key.
                If ItemInventoryAssemblyRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemInventoryAssemblyRet.SelectSingleNode("./ListID").InnerText
                ' Timestamps pass through DateTimeFromQBToDB, so the record holds the database
                ' form of the QuickBooks time text. InventoryDate below is converted the same way.
                If ItemInventoryAssemblyRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemInventoryAssemblyRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemInventoryAssemblyRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemInventoryAssemblyRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemInventoryAssemblyRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemInventoryAssemblyRet.SelectSingleNode("./EditSequence").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemInventoryAssemblyRet.SelectSingleNode("./Name").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ItemInventoryAssemblyRet.SelectSingleNode("./FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemInventoryAssemblyRet.SelectSingleNode("./IsActive").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./ClassRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./ParentRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./ParentRef/FullName").InnerText
                ' Sublevel and the numeric fields below are stored as the element's text. They are
                ' converted only by the column kinds (i, n) when written.
                If ItemInventoryAssemblyRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ItemInventoryAssemblyRet.SelectSingleNode("./Sublevel").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID") IsNot Nothing Then .UnitOfMeasureSetRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName") IsNot Nothing Then .UnitOfMeasureSetRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ManufacturerPartNumber") IsNot Nothing Then .ManufacturerPartNumber = ItemInventoryAssemblyRet.SelectSingleNode("./ManufacturerPartNumber").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = ItemInventoryAssemblyRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./SalesDesc") IsNot Nothing Then .SalesDesc = ItemInventoryAssemblyRet.SelectSingleNode("./SalesDesc").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./SalesPrice") IsNot Nothing Then .SalesPrice = ItemInventoryAssemblyRet.SelectSingleNode("./SalesPrice").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./IncomeAccountRef/ListID") IsNot Nothing Then .IncomeAccountRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./IncomeAccountRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./IncomeAccountRef/FullName") IsNot Nothing Then .IncomeAccountRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./IncomeAccountRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseDesc") IsNot Nothing Then .PurchaseDesc = ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseDesc").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseCost") IsNot Nothing Then .PurchaseCost = ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseCost").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseTaxCodeRef/FullName") IsNot Nothing Then .PurchaseTaxCodeRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseTaxCodeRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseTaxCodeRef/ListID") IsNot Nothing Then .PurchaseTaxCodeRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./PurchaseTaxCodeRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./COGSAccountRef/ListID") IsNot Nothing Then .COGSAccountRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./COGSAccountRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./COGSAccountRef/FullName") IsNot Nothing Then .COGSAccountRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./COGSAccountRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PrefVendorRef/ListID") IsNot Nothing Then .PrefVendorRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./PrefVendorRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./PrefVendorRef/FullName") IsNot Nothing Then .PrefVendorRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./PrefVendorRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./AssetAccountRef/ListID") IsNot Nothing Then .AssetAccountRef_ListID = ItemInventoryAssemblyRet.SelectSingleNode("./AssetAccountRef/ListID").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./AssetAccountRef/FullName") IsNot Nothing Then .AssetAccountRef_FullName = ItemInventoryAssemblyRet.SelectSingleNode("./AssetAccountRef/FullName").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./BuildPoint") IsNot Nothing Then .BuildPoint = ItemInventoryAssemblyRet.SelectSingleNode("./BuildPoint").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnHand").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./TotalValue") IsNot Nothing Then .TotalValue = ItemInventoryAssemblyRet.SelectSingleNode("./TotalValue").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./InventoryDate") IsNot Nothing Then .InventoryDate = DateTimeFromQBToDB(ItemInventoryAssemblyRet.SelectSingleNode("./InventoryDate").InnerText)
                If ItemInventoryAssemblyRet.SelectSingleNode("./Max") IsNot Nothing Then .Max = ItemInventoryAssemblyRet.SelectSingleNode("./Max").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./AverageCost") IsNot Nothing Then .AverageCost = ItemInventoryAssemblyRet.SelectSingleNode("./AverageCost").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnOrder") IsNot Nothing Then .QuantityOnOrder = ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnOrder").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder") IsNot Nothing Then .QuantityOnSalesOrder = ItemInventoryAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemInventoryAssemblyRet.SelectSingleNode("./BarCodeValue").InnerText
                If ItemInventoryAssemblyRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemInventoryAssemblyRet.SelectSingleNode("./ExternalGUID").InnerText
                ' The DataExtRet children and the fifteen custom field slots go together to
                ' SetCustomFieldByTableNameQB with this table's name.
                If ItemInventoryAssemblyRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemInventoryAssemblyRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' Only direct ItemInventoryAssemblyLine children of this Ret are taken, so lines of
            ' other Rets in the same response are not mixed in.
            Dim _nodes0 As XmlNodeList = ItemInventoryAssemblyRet.SelectNodes("./ItemInventoryAssemblyLine")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New ItemInventoryAssemblyLineRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./ItemInventoryRef/ListID") IsNot Nothing Then .ItemInventoryRef_ListID = _node0.SelectSingleNode("./ItemInventoryRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ItemInventoryRef/FullName") IsNot Nothing Then .ItemInventoryRef_FullName = _node0.SelectSingleNode("./ItemInventoryRef/FullName").InnerText
                    If _node0.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = _node0.SelectSingleNode("./Quantity").InnerText
                End With
                ' The parent key is the ListID parsed above. A Ret without ListID gives lines
                ' whose parent key is "".
                _line0.PARENT_IDKEY = _record.ListID
                ' SeqNum records each line's position, counting from 1: the third line in the
                ' response gets 3.
                _line0.SeqNum = _i0 + 1
                _record.itemInventoryAssemblyLineRetList.Add(_line0)
            Next
            ' The record is added only after all its lines are parsed. An exception partway
            ' through leaves the whole record out of the list.
            _itemInventoryAssemblyList.Add(_record)
        Catch ex As Exception
            ' Only the exception message is logged. The rest of the response is still parsed by
            ' the caller's loop.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemInventoryAssemblyRet", ex.Message)
        End Try
    End Sub

End Class
