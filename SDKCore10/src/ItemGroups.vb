Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the itemgroup table and its child tables (itemgrouplineret)
''' in step with QuickBooks ItemGroup records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemGroups
    'list of ItemGroup records parsed from QuickBooks
    Public itemGroupList As New List(Of ItemGroup)
    'list of ItemGroup records read from the database to send to QuickBooks
    Public itemGroupListToUpd As New List(Of ItemGroup)

    ''' <summary>
    ''' TableNameQB is the name used on the QuickBooks side: it goes to every request builder, trace
    ''' call, NewError call and GetAttributes. TableNameDB is the lowercase name passed to the
    ''' database calls: create, delete, WriteRow and SetOperationFieldListID. The two are kept apart
    ''' because each call takes one or the other.
    ''' </summary>
    Public Const TableNameQB As String = "ItemGroup"
    Public Const TableNameDB As String = "itemgroup"
    ''' <summary>
    ''' Passed with TableNameQB to GetRecordCount, SendRequestToQB and the other request builders,
    ''' which take both the name and the enumeration value.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.ItemGroup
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
    ''' Carries progress in two ways. While populating it carries gRecordSent against gtotalRecord.
    ''' During UpdateQB it carries each operation's running count against the total read from the
    ''' table list, for example gRecordAdded against gRecordAddCount.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    ''' <summary>
    ''' Raised with "ItemGroupLine" before a record's lines are written and with "" after them, so a
    ''' listener can tell when child-table progress starts and stops.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' The parsed-block queue is the only hand-off between the two populate threads. Every Enqueue
    ''' and Dequeue on it is wrapped in SyncLock on the queue itself.
    ''' </summary>
    Private mItemGroupParsedQueue As New Queue(Of List(Of ItemGroup))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' Populate is the entry point. The block paths below are reached only through it,
            ' after the record count has been read.
            glog.LogEntry(gInfo, "Populating ItemGroup Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemGroup Table.")
            ' Reset so that the first record written reports 1 in RecordEvent.
            gRecordSent = 0
            itemGroupList = New List(Of ItemGroup)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Each stage is preceded by the same gCancel check. On cancel the method raises
            ' CancelEvent and returns False, and nothing is written after that point.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the QuickBooks count in gRetCount as a string, which is why it
            ' is compared with "0" and parsed below.
            GetRecordCount(TableNameQB, EnumTableName)
            ' A count of "0" skips every request and goes to the status-message check at the end,
            ' which returns True. If TryParse fails, or the count is at most
            ' AmountRecordsPerQuery, control falls through to the single request. For example,
            ' with 100 per query, a count of 250 takes a block path and a count of 80 sends one
            ' request.
            If gRetCount <> "0" Then
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' Both block paths return their own result directly, so the single request
                        ' below is never sent once a block path is chosen.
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
                ' SendRequestToQB fills gResponse and gStatusMessage, which the checks below read.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response means nothing came back from QuickBooks. The message left in
                ' gStatusMessage is logged and the populate fails.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemGroup: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status attributes of gResponse into gStatusCode,
                ' gStatusSeverity and gStatusMessage. Code "-1" fails the populate and "0" writes
                ' the records. Any other code falls through to the message check at the end and
                ' still returns True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemGroup: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The response is traced before it is parsed, so it is saved even if parsing
                    ' throws.
                    TracePopulateSave(TableNameQB)
                    ' No response is passed in, so WalkItemGroupQueryRs parses gResponse.
                    WalkItemGroupQueryRs(itemGroupList)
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
                    ' SendResponseToDatabase expects an open connection, so a failure here ends
                    ' the populate before anything is written.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemGroup Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The progress total is reset to the number of records actually parsed, which
                    ' can differ from the count GetRecordCount returned.
                    gtotalRecord = itemGroupList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemGroupList)
                    Return True
                End If
            End If

            ' The first message is matched exactly and the second only by Contains. Both are
            ' logged as information, and any other message is logged as a warning. Every branch
            ' returns True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemGroup Table. " & gStatusMessage, gMyName)
            End If
            ' This return is reached for a count of "0" and for any status code other than "0" or
            ' "-1", so an empty or unsupported table does not fail the run.
            Return True
        Catch ex As Exception
            ' Exceptions from any step, including parsing and writing, are logged and reported
            ' through NewError under this table's QuickBooks name.
            glog.LogEntry(gError, "Error Populating ItemGroup Table. " & ex.Message, gMyName)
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
        ' remainingRecords was taken from gtotalRecord before the retrieval thread starts, and
        ' that thread later overwrites gtotalRecord. For example, with 250 records and 100 per
        ' query, the countdown goes 150, then 50, then -50, so only the third block written can
        ' end the loop through the check at the end of it.
        Try
            ' Both queues are replaced so that no block left from an earlier run is written in
            ' this one.
            mResponseQueue = New Queue(Of String)
            mItemGroupParsedQueue = New Queue(Of List(Of ItemGroup))
            mRecordCount = 0
            itemGroupList = New List(Of ItemGroup)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is created or emptied before the retrieval thread starts, so no block can
            ' reach the writer before the table is ready.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' Retrieval starts before the database connection is opened, so the QuickBooks query
            ' overlaps with connecting.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            ' This thread does all database writing. The retrieval thread only queries QuickBooks
            ' and parses.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemGroup Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop polls the queue. It writes one block per pass and sleeps 10 ms when there
            ' is nothing to take.
            While True
                If gCancel Then
                    ' Abort ends the retrieval thread from outside. That thread's catch recognises
                    ' the abort message and returns without logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty queue is not the end by itself: the loop ends only when the retrieval
                ' thread has also finished. Otherwise it waits for the next block.
                If mItemGroupParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemGroupParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown moves before the write, so it counts blocks taken from the queue
                ' whether or not their rows are written.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' The lock matches the one the retrieval thread holds while it enqueues, so
                ' Dequeue never runs in the middle of an Enqueue.
                SyncLock mItemGroupParsedQueue
                    itemGroupList = mItemGroupParsedQueue.Dequeue
                End SyncLock
                ' The RecordEvent total during this write is gtotalRecord, which the retrieval
                ' thread set from the iterator counts.
                SendResponseToDatabase(itemGroupList)
                ' A fresh list is assigned so that itemGroupList does not keep holding a block
                ' that has already been written.
                itemGroupList = New List(Of ItemGroup)
                ' All three conditions must hold: the countdown has reached zero, the retrieval
                ' thread has ended and no block is still queued. This stops a fast writer from
                ' quitting while a block is still in transit.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemGroupParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            ' Reaching here means every queued block was handed to SendResponseToDatabase.
            ' Row-level errors were already logged there and do not change this result.
            Return True
        Catch ex As Exception
            ' The error trace is saved with an empty second argument, unlike the populate traces,
            ' which pass a response or a count.
            glog.LogEntry(gError, "Populate Block MultiThreat ItemGroup Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemGroup)
        ' Everything on this thread runs inside the Try, so an abort or a cancel lands in the
        ' catch below.
        Try
            ' The True argument starts a QuickBooks iterator. It leaves gIteratorID and
            ' gIteratorRemainingCount set for the continuation calls, and gRetCount holds the size
            ' of this first block.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The response goes through mResponseQueue: it is enqueued, peeked for the trace, then
            ' dequeued for parsing, all on this thread.
            mResponseQueue.Enqueue(gResponse)
            ' Example: a first block of 100 with 150 remaining gives a total of 250. The writing
            ' thread uses this value as the total in RecordEvent.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' The running count starts with the first block, so the loop below asks only for what
            ' remains.
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemGroupQueryRs(_blockList, mResponseQueue.Dequeue)
            ' _blockList is handed to the writer through the queue here. From this point the
            ' writer owns that list.
            SyncLock mItemGroupParsedQueue
                mItemGroupParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel just ends this thread. The writing thread sees the same gCancel and raises
            ' CancelEvent.
            If gCancel Then
                Return
            End If
            ' Example: with 250 in total and blocks of 100, the continuation calls return 100 and
            ' 50, and the loop stops when the count reaches 250.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Retrieval pauses in 100 ms steps while more than ten raw responses are waiting.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' The False argument continues the iterator named by gIteratorID instead of
                ' starting a new one.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list is needed for every block because the previous one is now in the
                ' queue and belongs to the writer.
                _blockList = New List(Of ItemGroup)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemGroupQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemGroupParsedQueue
                    mItemGroupParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The block size is added after the block has been queued, so a block that returns
                ' nothing still updates the count before the zero check.
                mRecordCount += CInt(gRetCount)
                ' A block of zero records ends the loop even when the running count is below the
                ' total, so the thread cannot keep requesting empty blocks.
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemGroup Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        ' Blocks are written one at a time on this thread. Each is queried, parsed and written
        ' before the next is requested.
        Try
            ' Progress and the running count restart for this run, and itemGroupList is cleared
            ' before the first block.
            gRecordSent = 0
            mRecordCount = 0
            itemGroupList = New List(Of ItemGroup)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The True argument starts the iterator. The first block lands in gResponse, and
            ' gIteratorID and gIteratorRemainingCount are kept for the continuation calls.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed from gResponse straight after the call, with no status
            ' check on the response.
            WalkItemGroupQueryRs(itemGroupList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared only once, after the first block is parsed and before any row
            ' is written.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemGroup Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' While this first block is written, gtotalRecord still holds the count Populate read,
            ' because the iterator total is computed only afterwards.
            SendResponseToDatabase(itemGroupList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount starts at 0 here, so after this line it equals the size of the first
            ' block.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records how many records have been retrieved so far, rather than the
            ' response.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            ' Example: with 250 in total and blocks of 100, two more passes add 100 and then 50,
            ' and the loop ends at 250.
            Do While mRecordCount < gtotalRecord
                itemGroupList = New List(Of ItemGroup)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The False argument and gIteratorID continue the iterator that the first call
                ' opened.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' A pass that returns zero records ends the loop before parsing, so an empty block
                ' is never written.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                ' itemGroupList was emptied at the top of the pass, so it holds only this block.
                WalkItemGroupQueryRs(itemGroupList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each block is written before the next request is sent, and the trace is updated
                ' after the write.
                SendResponseToDatabase(itemGroupList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemGroup Table. " & ex.Message, gMyName)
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
            ' RefreshFromQB applies deletions made in QuickBooks and then writes the records that
            ' changed, without creating or clearing the table.
            glog.LogEntry(gInfo, "Refreshing ItemGroup Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemGroup Table.")
            gRecordSent = 0
            itemGroupList = New List(Of ItemGroup)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are applied before the changed records are fetched. Any failure inside is
            ' logged there and does not stop the refresh.
            HandlesDeletedListFromQB()
            ' The refresh request is built by SendRequestToQB_RefreshOperation. Its response goes
            ' through the same empty, "-1" and "0" checks as Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemGroup: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemGroup: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Unlike Populate, no table is created or emptied and no connection is opened here
            ' before the records are written.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemGroupQueryRs(itemGroupList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total reported in RecordEvent is the number of changed records parsed from
                ' the response.
                gtotalRecord = itemGroupList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemGroupList)
                Return True
            End If

            ' Both "nothing found" forms are logged as information, not as errors, but all three
            ' branches still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemGroup table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemGroup table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemGroup table. " & gStatusMessage, gMyName)
            End If
            ' False here means only that no changed records were written, and it is also returned
            ' for the informational cases.
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemGroup table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        Try
            ' The query asks QuickBooks which list records of this type were deleted.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' GetAttributesListDeleted sets gStatusCode for the ListDeleted response. Any code
            ' other than "0" skips both steps silently.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Parsing fills gListDeletedRetList, which both loops below read.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' recordDeleted starts as True and is passed to the delete of the main row. A
                    ' ListDeleted entry is logged only when recordDeleted is still True after that
                    ' call.
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' The rows go in this order for each deleted ListID: child lines first,
                        ' then the shared items row, then the itemgroup row.
                        DeleteChildRecordFromDB("itemgrouplineret", ld.ListID)
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' This step is independent of the one above, so the deleted entries can be both
                ' removed from the tables and recorded to the database.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            ' A failure here is logged and reported but does not reach RefreshFromQB, which
            ' carries on with the refresh.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemGroup table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (itemgrouplineret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemGroup table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemGroup table.")
            gRecordSent = 0
            ' The request ID starts at 1 and grows by one for every record, including records that
            ' fail or have an unknown operation. Each request header in a run therefore gets a
            ' different number.
            Dim _requestID As Integer = 1
            ' Both lists are rebuilt for each run. They collect a request/response pair per
            ' record, keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            itemGroupListToUpd = New List(Of ItemGroup)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Each call appends to itemGroupListToUpd, and each reader is closed before the next
            ' one replaces it in dataReaderObject.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The child lines of each record are read by its ListID and attached to the record
            ' before any request is built.
            For Each _record As ItemGroup In itemGroupListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("itemgrouplineret", _record.ListID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New ItemGroupLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.itemGroupLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The four totals come from the table list entry for gCurrentTableNameDB and are used
            ' as the denominators in RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemGroup In itemGroupListToUpd
                Try
                    ' These globals hold the current record for the helpers. RefreshRecords
                    ' requests by gIDKEYUpdating, and Add, Mod and Refresh copy gUserData into the
                    ' record that is written back.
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
                    ' The ID moves on after the operation, so the next record's request has a new
                    ' number.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemGroup table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked only between records, so an operation already sent is never
                ' cut short here.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The trace is saved only when the whole loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemGroup table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader is held in the shared dataReaderObject and used late-bound as Object, so a
        ' reader from any of the imported database providers works here.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemGroup
                _record.SetDataFromDB(dataReaderObject)
                itemGroupListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemGroup As ItemGroup)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The request asks for the record whose ListID is in gIDKEYUpdating, which UpdateQB
            ' set from the row.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs a non-empty response and a severity other than "Error". A warning
            ' severity therefore still refreshes the row.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemGroupList = New List(Of ItemGroup)
                WalkItemGroupQueryRs(itemGroupList, gResponse)
                ' If the response holds no ItemGroupRet, First throws, and the catch below logs
                ' the ListID.
                itemGroupList.First.UserData = gUserData
                SendResponseToDatabase(itemGroupList)
                ' In this class gOperationResult is always set just before SetOperationFieldListID
                ' is called. That call receives only the table name and the ListID.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemGroupList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message is logged as a warning and then also as an error below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemGroup Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemGroup table. ListID:" & _tempItemGroup.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemGroup As ItemGroup)
        Try
            ' In trial mode the delete is skipped with only a warning. No request is sent and no
            ' error is recorded.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' DeleteListRecordFromQB sends the delete and leaves the outcome in gStatusCode,
            ' gStatusMessage and gResponse.
            DeleteListRecordFromQB(_tempItemGroup.ListID, TableNameQB)
            ' The request is taken from gXmlBuilder. The stored response joins gResponse and
            ' gResponseQBError, so an error text is kept with the response.
            gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gResponse & gResponseQBError))
            ' Only status "0" counts as deleted. Add and Mod instead test that severity is not
            ' "Error".
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemGroup.ListID, gMyName)
                ' With gRefreshDatabase off, the database rows stay as they are even though the
                ' record is gone from QuickBooks.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempItemGroup.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemGroup.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemGroup. Record: " & _tempItemGroup.ListID & ". " & gStatusMessage, gMyName)
                ' The operation field is marked "Error" only when gSetOperationFieldToResult is
                ' set. The add and mod build errors mark it in every case.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemGroup table. ListID:" & _tempItemGroup.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' This uses the two-argument form of DeleteListRecordFromDB, unlike the deleted-list
        ' handler, which also passes a flag.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteChildRecordFromDB("itemgrouplineret", _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemGroup As ItemGroup, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' An empty string from the check means the row can be sent. Any other text is the
            ' reason it cannot, and goes to the Else branch below.
            Dim _checkBeforeSend As String = _tempItemGroup.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The header, the body from BuildXml_AddRq and the footer must go into gXmlBuilder
                ' in this order before NewSendRequest sends it.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempItemGroup.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    ' If the body cannot be built, the partial request is logged, the message is
                    ' stored as the response and the row is marked "Error" whether or not
                    ' gSetOperationFieldToResult is set.
                    gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends what gXmlBuilder holds and returns the raw response, which
                ' replaces gResponse.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error text takes priority. Otherwise the result is the severity,
                ' for example "Info" or "Warn".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gResponse))
                ' A warning severity still counts as an add and updates the database.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemGroup.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemGroupList = New List(Of ItemGroup)
                        ' The True argument makes the parser read ItemGroupAddRs instead of
                        ' ItemGroupQueryRs.
                        WalkItemGroupQueryRs(itemGroupList, gResponse, True)
                        itemGroupList.First.UserData = gUserData
                        SendResponseToDatabase(itemGroupList)
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, itemGroupList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                    End If
                Else
                    ' A failed send always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemGroup. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Here the check text is stored as the response, because nothing was sent for this
                ' row.
                gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemGroup table. ListID: " & _tempItemGroup.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemGroup table. ListID:" & _tempItemGroup.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemGroup As ItemGroup, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _checkBeforeSend As String = _tempItemGroup.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The whole request is rebuilt on each pass so that it carries the EditSequence
                ' taken from the previous response.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemGroup.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Any status other than 3200 ends the loop. On 3200 the ModRs is parsed and
                    ' its EditSequence is copied onto the record before the next pass.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemGroup)
                    ' The fourth argument makes the parser read ItemGroupModRs. If that response
                    ' holds no ItemGroupRet, First throws and the catch logs the row.
                    WalkItemGroupQueryRs(_modRs, gResponse, False, True)
                    _tempItemGroup.EditSequence = _modRs.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' On success "Updated" replaces the severity set above, so the operation field
                    ' shows "Updated", not "Info".
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemGroupList = New List(Of ItemGroup)
                        ' The row is rewritten from the ModRs, so it takes the new EditSequence
                        ' and TimeModified that QuickBooks returned.
                        WalkItemGroupQueryRs(itemGroupList, gResponse, False, True)
                        itemGroupList.First.UserData = gUserData
                        SendResponseToDatabase(itemGroupList)
                        ' The ListID does not change on a modify, so the parsed ListID and the
                        ' row's ListID are the same.
                        SetOperationFieldListID(TableNameDB, itemGroupList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                    End If
                Else
                    ' A failed modify always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemGroup. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' The check failed before any header was built, so the check text is stored as the
                ' response.
                gRequestXmlList.Add(Tuple.Create(_tempItemGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemGroup.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemGroup table. ListID: " & _tempItemGroup.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemGroup.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemGroup table. ListID:" & _tempItemGroup.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_itemGroupList As List(Of ItemGroup))
        ' Three passes run in order: the main rows, then the child lines, then the items rows. All
        ' three loop over the same list.
        For Each _record As ItemGroup In _itemGroupList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The counter moves before the write, so a row that fails still counts toward the
                ' progress shown.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemGroup")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The fourth argument is False only when gSupportUserDataField is off, gAppendData
                ' is not "" and the table had no records, for example "del" on a freshly prepared
                ' table. A True result from WriteRow counts as an update and False counts as an
                ' add.
                If WriteRow(TableNameDB, "ListID", ItemGroupColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. ItemGroup ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child lines are written only when gSupportSubTablesPopulate is set. Otherwise the
        ' itemgrouplineret table is left as it is.
        If gSupportSubTablesPopulate Then
            For Each _record As ItemGroup In _itemGroupList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Old lines are removed even when the record now has none. A group whose lines
                    ' were all removed in QuickBooks therefore ends with no child rows.
                    DeleteChildRecordFromDB("itemgrouplineret", _record.ListID)
                    If _record.itemGroupLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim _count0 As Integer = 0
                        For Each _line As ItemGroupLineRet In _record.itemGroupLineRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.itemGroupLineRetList.Count)
                            ' No key column and False are passed, so every line is written as a
                            ' new row after the delete above.
                            WriteRow("itemgrouplineret", "", ItemGroupLineRetColumns(_line), False)
                        Next
                        ' The empty name tells the listener that child-table progress has
                        ' finished.
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, "Error Populating database child tables. ItemGroup ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
        'each item is mirrored into the shared items table
        For Each _record As ItemGroup In _itemGroupList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' A failure on the items row is logged for that record only, and the next record
                ' is still mirrored.
                WriteItemsRow(_record.ListID, _record.Name, TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the itemgroup table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemGroupColumns(_row As ItemGroup) As List(Of String())
        ' Example entry: {"IsActive", "b", "true"}, the parsed text, written as a boolean. Because
        ' UserData is kind k, an empty UserData is not written, and Add, Mod and Refresh copy
        ' gUserData onto the record before writing.
        Return New List(Of String()) From {
            New String() {"ListID", "t", _row.ListID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"Name", "t", _row.Name},
            New String() {"IsActive", "b", _row.IsActive},
            New String() {"BarCodeValue", "t", _row.BarCodeValue},
            New String() {"UnitOfMeasureSetRef_ListID", "t", _row.UnitOfMeasureSetRef_ListID},
            New String() {"UnitOfMeasureSetRef_FullName", "t", _row.UnitOfMeasureSetRef_FullName},
            New String() {"ItemDesc", "t", _row.ItemDesc},
            New String() {"IsPrintItemsInGroup", "b", _row.IsPrintItemsInGroup},
            New String() {"SpecialItemType", "t", _row.SpecialItemType},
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

    'Columns of the itemgrouplineret table for one line.
    Private Function ItemGroupLineRetColumns(_row As ItemGroupLineRet) As List(Of String())
        ' PARENT_IDKEY holds the group's ListID and is the link that DeleteChildRecordFromDB uses.
        ' A SeqNum of -1 becomes "", so the kind-k column is skipped. Parsed lines are numbered
        ' from 1.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"ItemRef_ListID", "t", _row.ItemRef_ListID},
            New String() {"ItemRef_FullName", "t", _row.ItemRef_FullName},
            New String() {"ItemGroupRef_ListID", "t", _row.ItemGroupRef_ListID},
            New String() {"ItemGroupRef_FullName", "t", _row.ItemGroupRef_FullName},
            New String() {"Desc", "t", _row.[Desc]},
            New String() {"Quantity", "n", _row.Quantity},
            New String() {"UnitOfMeasure", "t", _row.UnitOfMeasure},
            New String() {"OverrideUOMSetRef_ListID", "t", _row.OverrideUOMSetRef_ListID},
            New String() {"OverrideUOMSetRef_FullName", "t", _row.OverrideUOMSetRef_FullName},
            New String() {"TotalAmount", "n", _row.TotalAmount},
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
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the ItemGroupQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemGroupList.
    Private Sub WalkItemGroupQueryRs(_itemGroupList As List(Of ItemGroup), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel returns at once and leaves the list as it was.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver set, LoadXml does not fetch any external DTD or entity that the
            ' response names.
            xmldoc.XmlResolver = Nothing
            ' An empty _Response, passed or defaulted, means gResponse is parsed.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs is checked first, so it wins when both flags are True.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemGroupAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemGroupModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemGroupQueryRs")
            End If
            ' If the response has no element with the chosen tag, nothing is added and no error is
            ' raised.
            If nodelist.Count > 0 Then
                ' gResponseNode is shared, and is left pointing at this response's first matching
                ' element.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' An XPath starting with // matches every ItemGroupRet in the whole document, not
                ' only those under gResponseNode.
                Dim ListItemGroupRet As XmlNodeList = gResponseNode.SelectNodes("//ItemGroupRet")
                For rCtr As Integer = 0 To ListItemGroupRet.Count - 1
                    If gCancel Then Exit Sub
                    ' A record that fails is logged inside WalkItemGroupRet, and the loop goes on
                    ' to the next one.
                    WalkItemGroupRet(ListItemGroupRet.Item(rCtr), _itemGroupList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemGroup Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemGroupQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemGroupRet into a ItemGroup with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkItemGroupRet(ByVal ItemGroupRet As XmlNode, _itemGroupList As List(Of ItemGroup))
        Try
            If gCancel Then Exit Sub
            ' A record is built only for a real node, and is added to the list only after all its
            ' lines have parsed.
            If ItemGroupRet Is Nothing Then Exit Sub
            Dim _record As New ItemGroup
            With _record
                If ItemGroupRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemGroupRet.SelectSingleNode("./ListID").InnerText
                ' Times go through DateTimeFromQBToDB before they are stored. The other fields
                ' keep the raw element text.
                If ItemGroupRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemGroupRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemGroupRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemGroupRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemGroupRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemGroupRet.SelectSingleNode("./EditSequence").InnerText
                If ItemGroupRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemGroupRet.SelectSingleNode("./Name").InnerText
                ' IsActive keeps the QuickBooks text, for example "true". It is typed as a boolean
                ' only when ItemGroupColumns writes it with kind b.
                If ItemGroupRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemGroupRet.SelectSingleNode("./IsActive").InnerText
                If ItemGroupRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemGroupRet.SelectSingleNode("./BarCodeValue").InnerText
                If ItemGroupRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID") IsNot Nothing Then .UnitOfMeasureSetRef_ListID = ItemGroupRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID").InnerText
                If ItemGroupRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName") IsNot Nothing Then .UnitOfMeasureSetRef_FullName = ItemGroupRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName").InnerText
                If ItemGroupRet.SelectSingleNode("./ItemDesc") IsNot Nothing Then .ItemDesc = ItemGroupRet.SelectSingleNode("./ItemDesc").InnerText
                If ItemGroupRet.SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then .IsPrintItemsInGroup = ItemGroupRet.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                If ItemGroupRet.SelectSingleNode("./SpecialItemType") IsNot Nothing Then .SpecialItemType = ItemGroupRet.SelectSingleNode("./SpecialItemType").InnerText
                If ItemGroupRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemGroupRet.SelectSingleNode("./ExternalGUID").InnerText
                ' Custom fields from the DataExtRet elements are filled into CustomField1 to
                ' CustomField15 under the name ItemGroup. The lines below use "Item" instead.
                If ItemGroupRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemGroupRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' Lines are read in document order, which gives each one its sequence number below.
            Dim _nodes0 As XmlNodeList = ItemGroupRet.SelectNodes("./ItemGroupLine")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New ItemGroupLineRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node0.SelectSingleNode("./TxnLineID").InnerText
                    If _node0.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = _node0.SelectSingleNode("./ItemRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = _node0.SelectSingleNode("./ItemRef/FullName").InnerText
                    If _node0.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = _node0.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = _node0.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                    If _node0.SelectSingleNode("./Desc") IsNot Nothing Then .[Desc] = _node0.SelectSingleNode("./Desc").InnerText
                    If _node0.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = _node0.SelectSingleNode("./Quantity").InnerText
                    If _node0.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = _node0.SelectSingleNode("./UnitOfMeasure").InnerText
                    If _node0.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = _node0.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                    If _node0.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = _node0.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                    If _node0.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = _node0.SelectSingleNode("./TotalAmount").InnerText
                    If _node0.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", _node0.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End With
                ' The parent link is set after the With block from the record's ListID, which was
                ' parsed above.
                _line0.PARENT_IDKEY = _record.ListID
                ' Numbering starts at 1, so the third ItemGroupLine in the response gets SeqNum 3.
                _line0.SeqNum = _i0 + 1
                _record.itemGroupLineRetList.Add(_line0)
            Next
            ' If any step above throws, the record and all its lines are left out and the error is
            ' logged under this table's name.
            _itemGroupList.Add(_record)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemGroupRet", ex.Message)
        End Try
    End Sub

End Class
