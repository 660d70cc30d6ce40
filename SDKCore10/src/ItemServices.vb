Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the itemservice table and its child tables (salesorpurchaseret, salesandpurchaseret)
''' in step with QuickBooks ItemService records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemServices
    'list of ItemService records parsed from QuickBooks
    Public itemServiceList As New List(Of ItemService)
    'list of ItemService records read from the database to send to QuickBooks
    Public itemServiceListToUpd As New List(Of ItemService)

    ''' <summary>
    ''' TableNameQB names the table in QuickBooks requests, traces and error entries. TableNameDB
    ''' names the table in database create, delete, write and operation-field calls. The shared
    ''' items table and the two child tables are named by literals further down.
    ''' </summary>
    Public Const TableNameQB As String = "ItemService"
    Public Const TableNameDB As String = "itemservice"
    ''' <summary>
    ''' EnumTableName is passed with TableNameQB to each request builder, for example
    ''' GetRecordCount, SendRequestToQB and GetRecordAndDataStart, so both identify the same
    ''' QuickBooks list.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.ItemService
    ''' <summary>
    ''' These constants declare which operations this table supports. None of the methods below
    ''' branch on them.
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
    ''' RecordEvent carries a count so far and a total. SendResponseToDatabase raises it with
    ''' gRecordSent and gtotalRecord. Add, modify and delete raise it with their own per-operation
    ''' counters and the totals that UpdateQB reads.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    ''' <summary>
    ''' ChildTableEvent is raised with the child name before a record's lines are written, and with
    ''' an empty string after the last line. The front-end can use that pair to bracket child
    ''' progress.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' The retrieval thread enqueues parsed blocks on mItemServiceParsedQueue and the writing
    ''' thread dequeues them. Both sides lock on the queue object itself, so each Enqueue and
    ''' Dequeue is serialized. mResponseQueue is filled and emptied only on the retrieval thread.
    ''' </summary>
    Private mItemServiceParsedQueue As New Queue(Of List(Of ItemService))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            glog.LogEntry(gInfo, "Populating ItemService Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemService Table.")
            gRecordSent = 0
            itemServiceList = New List(Of ItemService)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the count as a string in gRetCount. When it is "0", everything
            ' below up to the status-message check is skipped, and gStatusMessage from the count
            ' request decides what is logged.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' If the count does not parse, TryParse leaves gtotalRecord at 0, and the
                ' single-request path below is used. For example, with AmountRecordsPerQuery 1000,
                ' a count of 2500 goes to a block populate and a count of 800 stays here.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between fetching and writing on two
                        ' threads and the sequential fetch-then-write loop. Both block paths
                        ' return directly, so the rest of Populate runs only for small tables.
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
                ' SendRequestToQB leaves the raw reply in gResponse. An empty gResponse below
                ' means the request itself failed, and gStatusMessage then holds the reason.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemService: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status of the reply into gStatusCode, gStatusMessage and
                ' gStatusSeverity. Code "-1" is treated as a hard failure. Code "0" means records
                ' follow. Any other code falls through to the message check at the end.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemService: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The trace is saved before parsing, so the raw reply is kept even if
                    ' WalkItemServiceQueryRs hits an error.
                    TracePopulateSave(TableNameQB)
                    WalkItemServiceQueryRs(itemServiceList)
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
                    ' The connection is opened only after the table has been created or cleared,
                    ' because SendResponseToDatabase writes on an already open connection.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemService Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is reset to the number of records actually parsed, so RecordEvent
                    ' progress runs from 1 to that count, not to the earlier QuickBooks count.
                    gtotalRecord = itemServiceList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemServiceList)
                    Return True
                End If
            End If

            ' Any non-zero status that is not "-1" ends here. Known not-found or not-enabled
            ' messages are logged as info and any other message as a warning, but both return
            ' True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemService is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemService Table. " & gStatusMessage, gMyName)
            End If
            Return True
        Catch ex As Exception
            ' Exceptions are logged and also recorded with NewError against the table, then
            ' reported as a failed populate.
            glog.LogEntry(gError, "Error Populating ItemService Table. " & ex.Message, gMyName)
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
            ' Both queues and the record counter are replaced on every run, so blocks left over
            ' from an earlier cancelled run are never written into this one.
            mResponseQueue = New Queue(Of String)
            mItemServiceParsedQueue = New Queue(Of List(Of ItemService))
            mRecordCount = 0
            itemServiceList = New List(Of ItemService)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts. That way no parsed block
            ' can reach the database before the table has been created or cleared.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb fetches and parses blocks on the new thread. This thread becomes
            ' the writer, and opening the connection below overlaps with the first QuickBooks
            ' request.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemService Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The writer polls the parsed queue, sleeping 10 ms whenever it is empty, and writes
            ' one block per pass.
            While True
                If gCancel Then
                    ' Aborting the retrieval thread raises an exception inside GetRecordsFromQb.
                    ' Its catch block recognises the abort message or gCancel and returns without
                    ' logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If mItemServiceParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemServiceParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown drops by the full block size even when the last block is smaller.
                ' With gtotalRecord 2500 and 1000 per query, it goes 1500, 500, then -500 after
                ' the third block.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Dequeue is done under the same lock the retrieval thread uses for Enqueue, so
                ' the two threads never change the queue at the same moment.
                SyncLock mItemServiceParsedQueue
                    itemServiceList = mItemServiceParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(itemServiceList)
                ' A fresh list is taken after writing, so itemServiceList never keeps a reference
                ' to a block that has already been written.
                itemServiceList = New List(Of ItemService)
                ' Leaving early needs all three conditions: the countdown is exhausted, the
                ' retrieval thread has ended and the queue is empty. Otherwise the idle check at
                ' the top of the loop decides.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemServiceParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            ' Any exception on the writing side is logged, recorded and traced, and the populate
            ' reports failure.
            glog.LogEntry(gError, "Populate Block MultiThreat ItemService Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemService)
        Try
            ' Passing True starts a QuickBooks iterator. The call leaves the first block in
            ' gResponse, its size in gRetCount, the number still to come in
            ' gIteratorRemainingCount and the iterator handle in gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The reply is queued, peeked for the trace and then dequeued for parsing. The raw
            ' text therefore passes through mResponseQueue before being parsed into _blockList.
            mResponseQueue.Enqueue(gResponse)
            ' The total is rebuilt from the iterator rather than from the earlier count. For
            ' example, a first block of 1000 with 1500 remaining gives 2500. mRecordCount then
            ' starts at 1000.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemServiceQueryRs(_blockList, mResponseQueue.Dequeue)
            ' The block is handed to the writer under the queue lock. After this point the thread
            ' does not touch _blockList again.
            SyncLock mItemServiceParsedQueue
                mItemServiceParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Blocks are fetched until the number received reaches the iterator's total, or until
            ' a block arrives empty.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' The thread waits in 100 ms steps while more than ten raw responses are queued.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Passing False with gIteratorID continues the same iterator, and each call
                ' returns the next block in gResponse and gRetCount.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' Each block gets its own new list, so the list already handed to the writer is
                ' never appended to.
                _blockList = New List(Of ItemService)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemServiceQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemServiceParsedQueue
                    mItemServiceParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The received count grows by this block's size. A block of 0 ends the loop even
                ' when mRecordCount is still below gtotalRecord.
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
            ' Other failures are logged and recorded. The thread then ends, and the writer stops
            ' once the queue has drained.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemService Table. " & ex.Message, gMyName)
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
            itemServiceList = New List(Of ItemService)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Passing True starts the iterator. The first block arrives in gResponse, and
            ' gRetCount, gIteratorRemainingCount and gIteratorID are read after it has been
            ' written.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' WalkItemServiceQueryRs is called without a response string, so it parses the block
            ' in gResponse.
            WalkItemServiceQueryRs(itemServiceList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared only after the first block has been fetched and parsed. A
            ' cancel before this point leaves the table as it was.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemService Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written before the totals are computed. gtotalRecord still holds
            ' the count from Populate at this point, so progress for the first block is measured
            ' against that count.
            SendResponseToDatabase(itemServiceList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount starts at the first block's size. For example, 1000 received with 1500
            ' remaining gives a total of 2500, so two more blocks are requested.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count of received records after each written block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                itemServiceList = New List(Of ItemService)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each further request continues the iterator by gIteratorID. One block is
                ' fetched, parsed and written per pass, so only one block is held in memory at a
                ' time.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before parsing. A block of 0 leaves the loop without writing,
                ' which ends the populate even if the iterator's total was not reached.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                WalkItemServiceQueryRs(itemServiceList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemServiceList)
                ' The running total is traced after each block is written.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemService Table. " & ex.Message, gMyName)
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
            glog.LogEntry(gInfo, "Refreshing ItemService Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemService Table.")
            gRecordSent = 0
            itemServiceList = New List(Of ItemService)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted records are applied before the changes are fetched. Errors inside
            ' HandlesDeletedListFromQB are caught there, so the refresh request below is still
            ' sent.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty reply means the refresh request failed, and gStatusMessage carries the
            ' reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemService: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemService: " & gStatusMessage, gMyName)
                Return False
            End If
            ' No table is created or cleared here. Refreshed records are written over existing
            ' rows by ListID, or inserted when no row matches.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemServiceQueryRs(itemServiceList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress for the refresh counts only the records parsed from this one reply.
                gtotalRecord = itemServiceList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemServiceList)
                Return True
            End If

            ' Every non-zero status ends with False. Only the wording and log level differ between
            ' an unchanged table and a real error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemService table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemService table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemService table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            ' Exceptions are logged, recorded with NewError, and reported as a failed refresh.
            glog.LogEntry(gError, "Error Refreshing ItemService table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        Try
            ' The ListDeleted query asks QuickBooks for list records of this type that have been
            ' deleted. GetAttributesListDeleted then reads its status into gStatusCode.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Parsing fills gListDeletedRetList, which both loops below iterate.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' recordDeleted is declared once before the loop and passed to the itemservice
                    ' delete. The log line for a record is written when it is True after that
                    ' call.
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' For each deleted ListID, both child tables and the items row are removed
                        ' before the itemservice row itself.
                        DeleteChildRecordFromDB("salesorpurchaseret", ld.ListID)
                        DeleteChildRecordFromDB("salesandpurchaseret", ld.ListID)
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' Sending the deleted records to the database is independent of deleting them, so
                ' both, either or neither can run in one refresh.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so the caller carries on with the
            ' refresh.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemService table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (salesorpurchaseret, salesandpurchaseret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemService table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemService table.")
            gRecordSent = 0
            ' _requestID numbers each QuickBooks request in this run and goes up by one per
            ' record, whether the record succeeded or failed. For example, the third record is
            ' sent with ID 3.
            Dim _requestID As Integer = 1
            ' Each run starts new request and response logs. Every entry pairs a record's ListID
            ' with the request XML or the reply text.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' All four database reads append to this one list, so records are processed in the
            ' order they were read.
            itemServiceListToUpd = New List(Of ItemService)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Each reader is fully read and closed before the next query is made, because all four
            ' share dataReaderObject.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Child lines are loaded from salesorpurchaseret and salesandpurchaseret into each
            ' record before any request is built, so every record carries its lines when it is
            ' sent.
            For Each _record As ItemService In itemServiceListToUpd
                ' A Nothing reader means no child query result. The reader is closed before the
                ' next query reuses dataReaderObject.
                dataReaderObject = GetDataRecordsByTableChildName("salesorpurchaseret", _record.ListID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New SalesOrPurchaseRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.salesOrPurchaseRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                dataReaderObject = GetDataRecordsByTableChildName("salesandpurchaseret", _record.ListID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New SalesAndPurchaseRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.salesAndPurchaseRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The four expected counts come from the table-list entry of gCurrentTableNameDB. They
            ' are the totals reported with RecordEvent during deletes, adds and updates.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemService In itemServiceListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch. RefreshRecords queries
                    ' by gIDKEYUpdating, and refreshed, added or modified rows get gUserData
                    ' written back.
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
                    ' The ID is advanced on both the success path and the error path, so later
                    ' records never reuse a number.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemService table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' One record's failure is logged against its ListID, and the loop moves on to
                    ' the next record.
                    Continue For
                End Try
                ' Cancel is checked after each record, so the record in progress always finishes
                ' first.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved only after every record has been tried.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemService table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader is stored in the shared dataReaderObject, and each row becomes one
        ' ItemService appended to itemServiceListToUpd.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemService
                _record.SetDataFromDB(dataReaderObject)
                itemServiceListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemService As ItemService)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The record is queried by gIDKEYUpdating rather than by the argument's ListID.
            ' UpdateQB sets the two to the same value.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Warnings count as success here. Only the "Error" severity or an empty reply leads to
            ' the error branch.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemServiceList = New List(Of ItemService)
                WalkItemServiceQueryRs(itemServiceList, gResponse)
                ' First throws if the reply held no ItemServiceRet. The catch below then logs and
                ' records that failure.
                itemServiceList.First.UserData = gUserData
                SendResponseToDatabase(itemServiceList)
                gOperationResult = "Refreshed"
                ' The operation field is set to "Refreshed" on the row with the ListID returned by
                ' QuickBooks.
                SetOperationFieldListID(TableNameDB, itemServiceList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning, and the error entry below is still
                ' written.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemService is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemService Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemService table. ListID:" & _tempItemService.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemService As ItemService)
        Try
            ' In trial mode no request is sent and the database row stays untouched. Only a
            ' warning is logged.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' DeleteListRecordFromQB leaves its status in gStatusCode and its reply in gResponse.
            ' The request and reply are logged whatever the outcome, with gResponseQBError
            ' appended to the reply.
            DeleteListRecordFromQB(_tempItemService.ListID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemService.ListID, gMyName)
                ' Without gRefreshDatabase, the record is gone from QuickBooks but its database
                ' rows, child rows and items row remain.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempItemService.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemService.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemService. Record: " & _tempItemService.ListID & ". " & gStatusMessage, gMyName)
                ' On a failed delete, the row's operation field is set to "Error" only when
                ' gSetOperationFieldToResult is on. Failed adds and modifies set it
                ' unconditionally.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemService table. ListID:" & _tempItemService.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' Rows are removed in the order parent row, child tables, then items.
        ' HandlesDeletedListFromQB removes them in the reverse order.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteChildRecordFromDB("salesorpurchaseret", _ListID)
        DeleteChildRecordFromDB("salesandpurchaseret", _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemService As ItemService, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns an empty string when the row can be sent, and
            ' otherwise returns the reason it cannot.
            Dim _checkBeforeSend As String = _tempItemService.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' One request is composed in gXmlBuilder as header, record body and footer.
                ' BuildXml_AddRq returns error text when it cannot build the body.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempItemService.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                    ' The build error is recorded as the response, and the row is marked "Error"
                    ' whether or not gSetOperationFieldToResult is on.
                    gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the composed request and returns the reply.
                ' GetAttributesFromAddRs then fills the status globals from it.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult starts as "Error" when QuickBooks reported an error, and
                ' otherwise as the severity. A successful add later sets it to "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemService.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemServiceList = New List(Of ItemService)
                        ' The reply is parsed as an AddRs, so the list holds the record as
                        ' QuickBooks created it, with its new ListID and EditSequence.
                        WalkItemServiceQueryRs(itemServiceList, gResponse, True)
                        ' The user data from the database row is carried over to the new record
                        ' before it is written.
                        itemServiceList.First.UserData = gUserData
                        SendResponseToDatabase(itemServiceList)
                        gOperationResult = "Added"
                        ' The operation field is set on the row stored under the new ListID.
                        SetOperationFieldListID(TableNameDB, itemServiceList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                    End If
                Else
                    ' A rejected add always marks the row "Error" and records the QuickBooks
                    ' message against gIDKEYUpdating.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemService. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The check message is recorded as the response, and the request entry holds
                ' whatever gXmlBuilder returns at this point.
                gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemService table. ListID: " & _tempItemService.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemService table. ListID:" & _tempItemService.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemService As ItemService, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_ModRq returns an empty string when the row can be sent as a
            ' modification, and otherwise returns the reason it cannot.
            Dim _checkBeforeSend As String = _tempItemService.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' Each pass rebuilds the whole request. After a 3200 reply, the next pass carries
                ' the EditSequence that QuickBooks returned. For example, a row with an outdated
                ' EditSequence is sent twice: once rejected with 3200, then again with the current
                ' value.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemService.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Any status other than 3200, whether success or another error, ends the retry
                    ' loop.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemService)
                    ' The ModRs reply is parsed only to read the current EditSequence, which is
                    ' copied onto the record being sent.
                    WalkItemServiceQueryRs(_modRs, gResponse, False, True)
                    _tempItemService.EditSequence = _modRs.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the database refresh, so it is the value written by
                    ' both SetOperationFieldListID calls below.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemServiceList = New List(Of ItemService)
                        ' The reply is parsed as a ModRs, so the stored row gets the values and
                        ' the new EditSequence that QuickBooks returned.
                        WalkItemServiceQueryRs(itemServiceList, gResponse, False, True)
                        itemServiceList.First.UserData = gUserData
                        SendResponseToDatabase(itemServiceList)
                        SetOperationFieldListID(TableNameDB, itemServiceList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                    End If
                Else
                    ' A rejected modification always marks the row "Error" and records the
                    ' QuickBooks message.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemService. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' The check message is recorded as the response, and the row is marked only when
                ' gSetOperationFieldToResult is on.
                gRequestXmlList.Add(Tuple.Create(_tempItemService.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemService.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemService table. ListID: " & _tempItemService.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemService.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemService table. ListID:" & _tempItemService.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_itemServiceList As List(Of ItemService))
        For Each _record As ItemService In _itemServiceList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The counter goes up before the write, so RecordEvent reports the current record
                ' as sent even if the write then fails.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemService")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' WriteRow returns True when it updated an existing row, and the counters follow
                ' that result. The last argument is False only in "del" mode, on a table without
                ' records, with user-data support off.
                If WriteRow(TableNameDB, "ListID", ItemServiceColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. ItemService ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child rows are rewritten only when sub-table populate is on. A second pass over the list
        ' handles them after all parent rows have been written.
        If gSupportSubTablesPopulate Then
            For Each _record As ItemService In _itemServiceList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' A record's old lines are deleted even when it now has none, so lines removed
                    ' in QuickBooks also disappear from the database.
                    DeleteChildRecordFromDB("salesorpurchaseret", _record.ListID)
                    If _record.salesOrPurchaseRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("SalesOrPurchase")
                        RaiseEvent StatusEvent("Sending to database: SalesOrPurchase")
                        Dim _count0 As Integer = 0
                        For Each _line As SalesOrPurchaseRet In _record.salesOrPurchaseRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.salesOrPurchaseRetList.Count)
                            ' Each line is written with no key column and False as the last
                            ' argument.
                            WriteRow("salesorpurchaseret", "", SalesOrPurchaseRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                    ' The second child table is replaced the same way, independently of the first.
                    ' A failure in either is caught for that record only.
                    DeleteChildRecordFromDB("salesandpurchaseret", _record.ListID)
                    If _record.salesAndPurchaseRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("SalesAndPurchase")
                        RaiseEvent StatusEvent("Sending to database: SalesAndPurchase")
                        Dim _count1 As Integer = 0
                        For Each _line As SalesAndPurchaseRet In _record.salesAndPurchaseRetList
                            _count1 += 1
                            RaiseEvent ChildRecordEvent(_count1, _record.salesAndPurchaseRetList.Count)
                            WriteRow("salesandpurchaseret", "", SalesAndPurchaseRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, "Error Populating database child tables. ItemService ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
        'each item is mirrored into the shared items table
        For Each _record As ItemService In _itemServiceList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The items row takes FullName, or Name when FullName is empty. For example, a
                ' record with Name "Labor" and an empty FullName is stored as "Labor".
                WriteItemsRow(_record.ListID, If(_record.FullName <> "", _record.FullName, _record.Name), TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the itemservice table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemServiceColumns(_row As ItemService) As List(Of String())
        ' Values are passed through as the record holds them. Kind "k" marks UserData and LSData
        ' as columns written only when they have a value, and LSData is derived from the two
        ' timestamps by LSDataValue.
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
            New String() {"UnitOfMeasureSetRef_ListID", "t", _row.UnitOfMeasureSetRef_ListID},
            New String() {"UnitOfMeasureSetRef_FullName", "t", _row.UnitOfMeasureSetRef_FullName},
            New String() {"IsTaxIncluded", "b", _row.IsTaxIncluded},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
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

    'Columns of the salesorpurchaseret table for one line.
    Private Function SalesOrPurchaseRetColumns(_row As SalesOrPurchaseRet) As List(Of String())
        ' A SeqNum of -1 becomes an empty string, so with kind "k" the column is left unwritten.
        ' Parsed lines get 1, 2, 3 and so on.
        Return New List(Of String()) From {
            New String() {"Desc", "t", _row.[Desc]},
            New String() {"Price", "n", _row.Price},
            New String() {"PricePercent", "n", _row.PricePercent},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function

    'Columns of the salesandpurchaseret table for one line.
    Private Function SalesAndPurchaseRetColumns(_row As SalesAndPurchaseRet) As List(Of String())
        ' These columns follow the same pattern. PARENT_IDKEY ties each line to its item's ListID,
        ' which is how DeleteChildRecordFromDB finds them.
        Return New List(Of String()) From {
            New String() {"SalesDesc", "t", _row.SalesDesc},
            New String() {"SalesPrice", "n", _row.SalesPrice},
            New String() {"IncomeAccountRef_ListID", "t", _row.IncomeAccountRef_ListID},
            New String() {"IncomeAccountRef_FullName", "t", _row.IncomeAccountRef_FullName},
            New String() {"PurchaseDesc", "t", _row.PurchaseDesc},
            New String() {"PurchaseCost", "n", _row.PurchaseCost},
            New String() {"PurchaseTaxCodeRef_ListID", "t", _row.PurchaseTaxCodeRef_ListID},
            New String() {"PurchaseTaxCodeRef_FullName", "t", _row.PurchaseTaxCodeRef_FullName},
            New String() {"ExpenseAccountRef_ListID", "t", _row.ExpenseAccountRef_ListID},
            New String() {"ExpenseAccountRef_FullName", "t", _row.ExpenseAccountRef_FullName},
            New String() {"PrefVendorRef_ListID", "t", _row.PrefVendorRef_ListID},
            New String() {"PrefVendorRef_FullName", "t", _row.PrefVendorRef_FullName},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the ItemServiceQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemServiceList.
    Private Sub WalkItemServiceQueryRs(_itemServiceList As List(Of ItemService), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel leaves the list unchanged. Callers that later call First on it, such as
            ' RefreshRecords, then throw and log.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no XmlResolver, LoadXml does not fetch external resources referenced by the
            ' reply.
            xmldoc.XmlResolver = Nothing
            ' An explicit response is used when given. Populate and RefreshFromQB omit it and
            ' parse gResponse.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' The two flags choose which reply element is looked for. When neither is set, a query
            ' reply is expected, and when no element matches, nothing is added.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemServiceAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemServiceModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemServiceQueryRs")
            End If
            If nodelist.Count > 0 Then
                ' The first matching element is stored in the global gResponseNode.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative status leaves the list empty even though the reply element was
                    ' found.
                    Exit Sub
                End If
                ' The path starts with //, so it matches every ItemServiceRet in the whole
                ' document, not only those under gResponseNode.
                Dim ListItemServiceRet As XmlNodeList = gResponseNode.SelectNodes("//ItemServiceRet")
                For rCtr As Integer = 0 To ListItemServiceRet.Count - 1
                    If gCancel Then Exit Sub
                    ' Records are added in document order, and each is parsed independently, so
                    ' one bad record does not stop the rest.
                    WalkItemServiceRet(ListItemServiceRet.Item(rCtr), _itemServiceList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemService Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemServiceRet into a ItemService with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkItemServiceRet(ByVal ItemServiceRet As XmlNode, _itemServiceList As List(Of ItemService))
        Try
            If gCancel Then Exit Sub
            ' A Nothing node adds no record.
            If ItemServiceRet Is Nothing Then Exit Sub
            Dim _record As New ItemService
            With _record
                ' Each field is set only when its element exists. Nested references such as
                ' ClassRef are read as ListID and FullName pairs.
                If ItemServiceRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemServiceRet.SelectSingleNode("./ListID").InnerText
                ' Timestamps go through DateTimeFromQBToDB before storage, and the resulting
                ' strings are later written with kind "d".
                If ItemServiceRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemServiceRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemServiceRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemServiceRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemServiceRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemServiceRet.SelectSingleNode("./EditSequence").InnerText
                If ItemServiceRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemServiceRet.SelectSingleNode("./Name").InnerText
                If ItemServiceRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ItemServiceRet.SelectSingleNode("./FullName").InnerText
                If ItemServiceRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemServiceRet.SelectSingleNode("./BarCodeValue").InnerText
                If ItemServiceRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemServiceRet.SelectSingleNode("./IsActive").InnerText
                If ItemServiceRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemServiceRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If ItemServiceRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemServiceRet.SelectSingleNode("./ClassRef/FullName").InnerText
                If ItemServiceRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ItemServiceRet.SelectSingleNode("./ParentRef/ListID").InnerText
                If ItemServiceRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ItemServiceRet.SelectSingleNode("./ParentRef/FullName").InnerText
                If ItemServiceRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ItemServiceRet.SelectSingleNode("./Sublevel").InnerText
                If ItemServiceRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID") IsNot Nothing Then .UnitOfMeasureSetRef_ListID = ItemServiceRet.SelectSingleNode("./UnitOfMeasureSetRef/ListID").InnerText
                If ItemServiceRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName") IsNot Nothing Then .UnitOfMeasureSetRef_FullName = ItemServiceRet.SelectSingleNode("./UnitOfMeasureSetRef/FullName").InnerText
                If ItemServiceRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = ItemServiceRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If ItemServiceRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemServiceRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                If ItemServiceRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemServiceRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                If ItemServiceRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemServiceRet.SelectSingleNode("./ExternalGUID").InnerText
                ' DataExtRet children are handed to SetCustomFieldByTableNameQB together with the
                ' fifteen CustomField members of the record.
                If ItemServiceRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemServiceRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' Only SalesOrPurchase elements directly under this ItemServiceRet are read, so lines
            ' of other records are never mixed in.
            Dim _nodes0 As XmlNodeList = ItemServiceRet.SelectNodes("./SalesOrPurchase")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New SalesOrPurchaseRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./Desc") IsNot Nothing Then .[Desc] = _node0.SelectSingleNode("./Desc").InnerText
                    If _node0.SelectSingleNode("./Price") IsNot Nothing Then .Price = _node0.SelectSingleNode("./Price").InnerText
                    If _node0.SelectSingleNode("./PricePercent") IsNot Nothing Then .PricePercent = _node0.SelectSingleNode("./PricePercent").InnerText
                    If _node0.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node0.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node0.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node0.SelectSingleNode("./AccountRef/FullName").InnerText
                End With
                ' Each line takes the parent's ListID as PARENT_IDKEY and its 1-based position as
                ' SeqNum. Three SalesOrPurchase elements become SeqNum 1, 2 and 3.
                _line0.PARENT_IDKEY = _record.ListID
                _line0.SeqNum = _i0 + 1
                _record.salesOrPurchaseRetList.Add(_line0)
            Next
            Dim _nodes1 As XmlNodeList = ItemServiceRet.SelectNodes("./SalesAndPurchase")
            For _i1 As Integer = 0 To _nodes1.Count - 1
                Dim _line1 As New SalesAndPurchaseRet
                Dim _node1 As XmlNode = _nodes1.Item(_i1)
                With _line1
                    If _node1.SelectSingleNode("./SalesDesc") IsNot Nothing Then .SalesDesc = _node1.SelectSingleNode("./SalesDesc").InnerText
                    If _node1.SelectSingleNode("./SalesPrice") IsNot Nothing Then .SalesPrice = _node1.SelectSingleNode("./SalesPrice").InnerText
                    If _node1.SelectSingleNode("./IncomeAccountRef/ListID") IsNot Nothing Then .IncomeAccountRef_ListID = _node1.SelectSingleNode("./IncomeAccountRef/ListID").InnerText
                    If _node1.SelectSingleNode("./IncomeAccountRef/FullName") IsNot Nothing Then .IncomeAccountRef_FullName = _node1.SelectSingleNode("./IncomeAccountRef/FullName").InnerText
                    If _node1.SelectSingleNode("./PurchaseDesc") IsNot Nothing Then .PurchaseDesc = _node1.SelectSingleNode("./PurchaseDesc").InnerText
                    If _node1.SelectSingleNode("./PurchaseCost") IsNot Nothing Then .PurchaseCost = _node1.SelectSingleNode("./PurchaseCost").InnerText
                    If _node1.SelectSingleNode("./PurchaseTaxCodeRef/ListID") IsNot Nothing Then .PurchaseTaxCodeRef_ListID = _node1.SelectSingleNode("./PurchaseTaxCodeRef/ListID").InnerText
                    If _node1.SelectSingleNode("./PurchaseTaxCodeRef/FullName") IsNot Nothing Then .PurchaseTaxCodeRef_FullName = _node1.SelectSingleNode("./PurchaseTaxCodeRef/FullName").InnerText
                    If _node1.SelectSingleNode("./ExpenseAccountRef/ListID") IsNot Nothing Then .ExpenseAccountRef_ListID = _node1.SelectSingleNode("./ExpenseAccountRef/ListID").InnerText
                    If _node1.SelectSingleNode("./ExpenseAccountRef/FullName") IsNot Nothing Then .ExpenseAccountRef_FullName = _node1.SelectSingleNode("./ExpenseAccountRef/FullName").InnerText
                    If _node1.SelectSingleNode("./PrefVendorRef/ListID") IsNot Nothing Then .PrefVendorRef_ListID = _node1.SelectSingleNode("./PrefVendorRef/ListID").InnerText
                    If _node1.SelectSingleNode("./PrefVendorRef/FullName") IsNot Nothing Then .PrefVendorRef_FullName = _node1.SelectSingleNode("./PrefVendorRef/FullName").InnerText
                End With
                ' SalesAndPurchase lines are numbered separately from SalesOrPurchase lines, each
                ' starting again at 1.
                _line1.PARENT_IDKEY = _record.ListID
                _line1.SeqNum = _i1 + 1
                _record.salesAndPurchaseRetList.Add(_line1)
            Next
            ' The record is added only after all its lines have been parsed. An exception anywhere
            ' above drops the whole record and logs the message.
            _itemServiceList.Add(_record)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message)
        End Try
    End Sub

End Class
