Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the inventoryadjustment table and its child tables (inventoryadjustmentlineret)
''' in step with QuickBooks InventoryAdjustment transactions.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class InventoryAdjustments
    'list of InventoryAdjustment records parsed from QuickBooks
    Public inventoryAdjustmentList As New List(Of InventoryAdjustment)
    'list of InventoryAdjustment records read from the database to send to QuickBooks
    Public inventoryAdjustmentListToUpd As New List(Of InventoryAdjustment)

    ''' <summary>
    ''' The QuickBooks name goes to every request, parse and trace helper and to NewError, while the
    ''' lowercase database name goes to table creation, row deletion, WriteRow and
    ''' SetOperationFieldTxnID, so the two must stay paired.
    ''' </summary>
    Public Const TableNameQB As String = "InventoryAdjustment"
    Public Const TableNameDB As String = "inventoryadjustment"
    ''' <summary>
    ''' The enum value is passed alongside TableNameQB to each request helper (GetRecordCount,
    ''' SendRequestToQB, GetRecordAndDataStart and the others), so both arguments always name the
    ''' same table.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.InventoryAdjustment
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
    ''' Raised with gRecordSent and gtotalRecord while rows are written, and with the per-operation
    ''' counters (deleted, added, updated) while records are sent to QuickBooks.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time gCancel is found set, and also when the database connection cannot be
    ''' opened in the populate paths, so the front-end treats both the same way.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Carries the child table name before a record's lines are written and an empty string after
    ''' them, so a listener can tell when child output ends.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' Counts run from 1 to the number of lines of the current record only, restarting for each
    ''' parent record.
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Both threads use this queue. Every Enqueue and Dequeue takes a lock on the queue itself.
    ''' mResponseQueue is only touched by the retrieval thread, which enqueues a response and
    ''' dequeues it again in the same pass.
    ''' </summary>
    Private mInventoryAdjustmentParsedQueue As New Queue(Of List(Of InventoryAdjustment))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            glog.LogEntry(gInfo, "Populating InventoryAdjustment Table.", gMyName)
            RaiseEvent StatusEvent("Populating InventoryAdjustment Table.")
            ' Reset so that progress reported through RecordEvent starts again at 1 for this run.
            gRecordSent = 0
            inventoryAdjustmentList = New List(Of InventoryAdjustment)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is checked before each slow step. The method raises CancelEvent and
            ' returns False instead of carrying on.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The date-chunk path skips the record count query entirely and does its own table
            ' preparation, so nothing below runs for it.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' The count comes back as a string in gRetCount. "0" skips all fetching and falls
            ' through to the status-message check near the end, which returns True.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' If TryParse fails, gtotalRecord becomes 0 and the single-request path is used.
                ' Example: with AmountRecordsPerQuery 1000, a count of 2500 goes to a block path
                ' and a count of 800 is fetched in one request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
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
                ' The response lands in gResponse. An empty response is treated as a failed
                ' request, with gStatusMessage as the reason.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "InventoryAdjustment: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status of the response into gStatusCode and
                ' gStatusMessage. "-1" is a hard error. Any code other than "0" and "-1" falls
                ' through to the message check and still returns True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "InventoryAdjustment: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' The walk reads gResponse because no response string is passed in.
                    WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' Table preparation happens only after a successful response has been
                        ' parsed, so an empty or failed query leaves the existing table untouched.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        ' In "del" mode without rebuilding from scratch, the existing table is
                        ' passed to DeleteRecordFromDB rather than recreated.
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' SendResponseToDatabase expects an open connection, so a failure here ends
                    ' the run with CancelEvent before any row is written.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating InventoryAdjustment Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total shown in progress is replaced by the number actually parsed, which
                    ' can differ from the count GetRecordCount reported.
                    gtotalRecord = inventoryAdjustmentList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(inventoryAdjustmentList)
                    Return True
                End If
            End If

            ' Both messages are matched by exact text or by substring. An empty table, or a
            ' feature the company file lacks, is logged as information; anything else becomes a
            ' warning. Either way the run returns True so the task goes on.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "InventoryAdjustment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate InventoryAdjustment Table. " & gStatusMessage, gMyName)
            End If
            Return True
        Catch ex As Exception
            ' Any exception here, including one from the block or chunk paths that they do not
            ' catch themselves, is logged and recorded with NewError, and the method returns
            ' False.
            glog.LogEntry(gError, "Error Populating InventoryAdjustment Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    'PopulateBlockDateInChunk    Blocks and sends records by date ranges from QuickBooks to the database
    '----------------------------------------------------------------------------------------------------
    Private Function PopulateBlockDateInChunk() As Boolean
        ' One request per window of NumberOfDayInChunk days; each window is written before the next
        ' is requested. Windows run from_date..from_date+N, then start the day after.
        Try
            ' Both counters restart. gRowsAdded and gRowsUpdated are not reset here, so they keep
            ' whatever earlier work left in them.
            gRecordSent = 0
            mRecordCount = 0
            inventoryAdjustmentList = New List(Of InventoryAdjustment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Preparation runs once before the loop, so every window after the first appends to
            ' rows written by earlier windows in this run.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' One connection is opened for all windows. SendResponseToDatabase relies on it for
            ' each window's write.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating InventoryAdjustment Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating InventoryAdjustment Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim ToChunkDate As String = ""
            ' Number of days added to a window's start to get its end. Values of 0 or less never
            ' reach here, because Populate only calls this when the value is above 0.
            Dim BlockDateInChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            Dim from_date As String = gTask.FromDate
            Dim to_date As String = gTask.ToDate
            ' Today and Custom use the task's FromDate and ToDate as given. Any other macro is
            ' handed to FromDataMacroToDateRange together with both dates, and the loop uses the
            ' values they hold afterwards.
            If DateMacro <> qbReportDateMacro.Today And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, from_date, to_date)
            End If

            While True
                ' A fresh list per window means each write sends only this window's records.
                inventoryAdjustmentList = New List(Of InventoryAdjustment)
                ' Cleared so that a request which returns nothing is not followed by re-parsing
                ' the previous window's response.
                gResponse = ""
                ToChunkDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockDateInChunk, DateTime.Parse(from_date)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends the current window's start and end, and passes the overall to_date as
                ' well.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, from_date, ToChunkDate, to_date)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' A hard error stops the whole loop with False. Rows from earlier windows have
                ' already been written and stay in the table.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "InventoryAdjustment: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' Any other non-zero status, such as a window with no matches, skips writing and
                ' moves on to the next window.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList)
                    If inventoryAdjustmentList.Count > 0 Then
                        ' The progress total grows window by window: rows already added or updated
                        ' plus this window's count. Example: 120 rows written so far and 30 parsed
                        ' now gives a total of 150.
                        gtotalRecord = gRowsAdded + gRowsUpdated + inventoryAdjustmentList.Count
                    End If
                    SendResponseToDatabase(inventoryAdjustmentList)
                End If
                ' The loop stops once a window's end reaches or passes to_date, so the last window
                ' may reach beyond to_date. A to_date earlier than the start makes the loop run
                ' exactly once.
                If DateTime.Parse(ToChunkDate) >= DateTime.Parse(to_date) Then
                    Exit While
                End If
                ' The next window starts the day after the previous window ended, so no day is
                ' requested twice.
                from_date = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(ToChunkDate)).ToString)
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk InventoryAdjustment Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockDateInChunk", ex.Message)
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
            ' Fresh queues per run keep blocks left behind by a cancelled or failed run from being
            ' written now.
            mResponseQueue = New Queue(Of String)
            mInventoryAdjustmentParsedQueue = New Queue(Of List(Of InventoryAdjustment))
            mRecordCount = 0
            inventoryAdjustmentList = New List(Of InventoryAdjustment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts, so it is ready before the
            ' first block is dequeued.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' From here on, GetRecordsFromQb fetches and parses blocks on its own thread while
            ' this thread only dequeues and writes them.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating InventoryAdjustment Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            While True
                If gCancel Then
                    ' Abort raises a thread-abort exception inside GetRecordsFromQb, which its
                    ' Catch treats as a normal end.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' When nothing is queued yet, the thread polls every 10 ms rather than blocking.
                If mInventoryAdjustmentParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mInventoryAdjustmentParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown drops by a full block size regardless of how many rows the block
                ' holds. Example: 2500 with 1000 per query gives 1500, then 500, then -500 after
                ' the third block.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Dequeues under the same lock the retrieval thread takes to enqueue, so the queue
                ' is never changed by both threads at once.
                SyncLock mInventoryAdjustmentParsedQueue
                    inventoryAdjustmentList = mInventoryAdjustmentParsedQueue.Dequeue
                End SyncLock
                ' The write happens on this thread while the retrieval thread may already be
                ' fetching the next block.
                SendResponseToDatabase(inventoryAdjustmentList)
                inventoryAdjustmentList = New List(Of InventoryAdjustment)
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mInventoryAdjustmentParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat InventoryAdjustment Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' On failure the trace is saved with an empty second argument, after the error has
            ' been logged and recorded.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of InventoryAdjustment)
        Try
            ' True starts a new iterator with no iterator ID. The block's row count and the
            ' remaining count are read afterwards from gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The total becomes the first block plus what the iterator reports as remaining.
            ' Example: 1000 returned and 1500 remaining gives 2500. This global is also read by
            ' the writing thread when it reports progress.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            ' The response is traced with Peek before Dequeue hands the same string to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' Parses into the local block list, not into inventoryAdjustmentList, which the
            ' writing thread owns.
            WalkInventoryAdjustmentQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mInventoryAdjustmentParsedQueue
                mInventoryAdjustmentParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Keeps fetching until the rows received reach the total computed from the first
            ' response.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' False continues the iterator started above, identified by gIteratorID.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list per block, because the previous one may still be waiting in the queue
                ' or being written.
                _blockList = New List(Of InventoryAdjustment)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkInventoryAdjustmentQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mInventoryAdjustmentParsedQueue
                    mInventoryAdjustmentParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' A block reporting zero rows ends the loop even if the total has not been
                ' reached, which stops an endless loop when the iterator runs dry early. That
                ' empty block has already been queued and writes nothing.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb InventoryAdjustment Table. " & ex.Message, gMyName)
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
            inventoryAdjustmentList = New List(Of InventoryAdjustment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True starts an iterator. The first block is parsed and written before the overall
            ' total is known.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' No response string is passed in, so the walk parses gResponse left by
            ' GetRecordAndDataStart.
            WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared after the first block is parsed but before it is written, so a
            ' failed first request leaves the table as it was.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating InventoryAdjustment Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written using whatever gtotalRecord Populate set, then the total
            ' is recomputed below.
            SendResponseToDatabase(inventoryAdjustmentList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Running count of rows received. Example: 1000 on the first block, then 2000 and
            ' 2500, ending the loop when the total is 2500.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace gets the running count as text.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                inventoryAdjustmentList = New List(Of InventoryAdjustment)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' False continues the same iterator by gIteratorID rather than starting a new
                ' query.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before parsing. A zero-row block ends the loop without
                ' parsing or writing, which keeps the loop from spinning when the iterator returns
                ' nothing.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
                WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(inventoryAdjustmentList)
                ' Traced after each block with the new running count.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block InventoryAdjustment Table. " & ex.Message, gMyName)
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
            glog.LogEntry(gInfo, "Refreshing InventoryAdjustment Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing InventoryAdjustment Table.")
            gRecordSent = 0
            inventoryAdjustmentList = New List(Of InventoryAdjustment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are handled before the changed ones are fetched. A failure
            ' there is logged inside HandlesDeletedTxnFromQB and does not stop the refresh.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If
            ' One request only, with no block or chunk logic, so every changed record arrives in a
            ' single response.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response and the "-1" status both return False after logging
            ' gStatusMessage.
            If gResponse = "" Then
                glog.LogEntry(gError, "InventoryAdjustment: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "InventoryAdjustment: " & gStatusMessage, gMyName)
                Return False
            End If
            ' The refresh never creates or empties the table. Each parsed record is simply written
            ' over the existing row with its TxnID, or added when none exists.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The progress total is the number of changed records in this response.
                gtotalRecord = inventoryAdjustmentList.Count
                gRecordSent = 0
                SendResponseToDatabase(inventoryAdjustmentList)
                Return True
            End If

            ' Both branches only log. The method returns False whenever no changed record was
            ' written, not only on a real error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "InventoryAdjustment table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "InventoryAdjustment table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing InventoryAdjustment table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing InventoryAdjustment table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the transactions deleted in QuickBooks to the database.
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' Asks QuickBooks for deleted InventoryAdjustment transactions.
            ' GetAttributesTxnDeleted sets gStatusCode, and nothing else happens unless it is "0".
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                ' The walk fills gTxnDeletedRetList, which both loops below read.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' IsTxnDeleted is passed to both header deletes and read after them. The
                    ' record is logged to the TxnDeleted log only when it is True.
                    Dim IsTxnDeleted As Boolean = True
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        ' Per TxnID: the child lines first, then the header row, then the row in
                        ' the shared "transaction" table.
                        DeleteChildRecordFromDB("inventoryadjustmentlineret", _txnDeletedRec.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _txnDeletedRec.TxnID, IsTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", _txnDeletedRec.TxnID, IsTxnDeleted)
                        If IsTxnDeleted Then
                            glog.LogEntry(gInfo, CStr(_txnDeletedRec.PrintData), "TxnDeleted")
                        End If
                    Next
                End If
                ' Independent of the deletion above. Both flags may be set, so the same deleted
                ' transactions can be removed from the tables and also written to the database by
                ' SendTxnDeletedRecordsToDatabase.
                If gSendDeletedRecordsToDatabase Then
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_txnDeletedRec)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so RefreshFromQB goes on to fetch
            ' changed records.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB InventoryAdjustment table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (inventoryadjustmentlineret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. InventoryAdjustment table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. InventoryAdjustment table.")
            gRecordSent = 0
            ' Request IDs start at 1 and go up by one for each record tried, including records
            ' that fail or have an unknown Operation. They are used in the Add and Mod request
            ' headers.
            Dim _requestID As Integer = 1
            ' Both lists are rebuilt for each run. Every send attempt appends a (TxnID, XML) pair,
            ' even when it fails validation.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            inventoryAdjustmentListToUpd = New List(Of InventoryAdjustment)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' All four readers append to the same list in this order. A row returned by more than
            ' one query is added once per query.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            For Each _record As InventoryAdjustment In inventoryAdjustmentListToUpd
                ' Each record's lines are loaded by its TxnID from the child table so they travel
                ' with the record when it is sent. A Nothing reader leaves the record with no
                ' lines.
                dataReaderObject = GetDataRecordsByTableChildName("inventoryadjustmentlineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New InventoryAdjustmentLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.inventoryAdjustmentLineRetList.Add(_line)
                    End While
                    ' The shared reader is closed before the next record reuses dataReaderObject.
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The four totals are taken from the table-list entry for gCurrentTableNameDB and
            ' serve as the denominators in RecordEvent for each kind of operation.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As InventoryAdjustment In inventoryAdjustmentListToUpd
                Try
                    ' These globals, not the record, are what RefreshRecords queries by and what
                    ' the add, update and refresh paths copy UserData from, so they must be set
                    ' before dispatch.
                    gIDKEYUpdating = _record.TxnID
                    gUserData = _record.UserData
                    ' Operation must be exactly one of these four lowercase words.
                    If _record.Operation = "delete" Then
                        ' A record whose Operation is none of the four words matches no branch and
                        ' is skipped, but it still uses a request ID.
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
                    ' The request ID still goes up on an exception, so later records keep their
                    ' positions.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks InventoryAdjustment table. TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The trace is saved once, after every record has been tried.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks InventoryAdjustment table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader goes into the shared dataReaderObject, which UpdateQB's child-line loop also
        ' uses.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New InventoryAdjustment
                ' SetDataFromDB fills the record from the current row, including the Operation
                ' that UpdateQB dispatches on.
                _record.SetDataFromDB(dataReaderObject)
                inventoryAdjustmentListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempInventoryAdjustment As InventoryAdjustment)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The query uses gIDKEYUpdating set by UpdateQB. The parameter is only used in the
            ' error message below.
            SendRequestToQB_TxnID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success means a non-Error severity and a non-empty response.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                inventoryAdjustmentList = New List(Of InventoryAdjustment)
                WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList, gResponse)
                ' First throws when the response holds no InventoryAdjustmentRet, which is caught
                ' below. UserData is restored from the database row because the parser never sets
                ' it.
                inventoryAdjustmentList.First.UserData = gUserData
                SendResponseToDatabase(inventoryAdjustmentList)
                gOperationResult = "Refreshed"
                ' The Operation field of the row with the returned TxnID is set to "Refreshed"
                ' through gOperationResult.
                SetOperationFieldTxnID(TableNameDB, inventoryAdjustmentList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' For this message a warning is logged first, and the error and NewError below
                ' still follow.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "InventoryAdjustment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database InventoryAdjustment Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. InventoryAdjustment table. TxnID:" & _tempInventoryAdjustment.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempInventoryAdjustment As InventoryAdjustment)
        Try
            ' In trial mode nothing is sent and nothing is recorded in the request and response
            ' lists.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempInventoryAdjustment.TxnID, TableNameQB)
            ' The request and the response, with gResponseQBError appended, are recorded whatever
            ' the outcome.
            gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempInventoryAdjustment.TxnID, gMyName)
                ' The database rows are removed only when the task refreshes the database.
                ' Otherwise they remain with their Operation value unchanged.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempInventoryAdjustment.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempInventoryAdjustment.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: InventoryAdjustment. Record: " & _tempInventoryAdjustment.TxnID & ". " & gStatusMessage, gMyName)
                ' A failed delete marks the row "Error" only when gSetOperationFieldToResult is
                ' set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. InventoryAdjustment table. TxnID:" & _tempInventoryAdjustment.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows.
    Private Sub DeleteRecordRows(_TxnID As String)
        ' The header row is deleted first, then every line whose parent is this TxnID.
        DeleteTxnRecordFromDB(TableNameDB, _TxnID)
        DeleteChildRecordFromDB("inventoryadjustmentlineret", _TxnID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new TxnID.
    Private Sub AddRecords(_tempInventoryAdjustment As InventoryAdjustment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' An empty string means the record passed validation. Any other text is the reason it
            ' cannot be sent, handled in the Else branch below.
            Dim _checkBeforeSend As String = _tempInventoryAdjustment.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' Header, body and footer must be built in this order into gXmlBuilder.
                ' BuildXml_AddRq returns an empty string on success.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempInventoryAdjustment.BuildXml_AddRq()
                ' A build failure always marks the row "Error", unlike the validation failure
                ' below, which does so only under gSetOperationFieldToResult.
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built request. Its response goes to gResponse, and
                ' GetAttributesFromAddRs reads its status.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' The result is "Error" when QuickBooks returned error text, otherwise the status
                ' severity. Later branches may overwrite it with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's TxnID is replaced by the record of the add response
                        DeleteRecordRows(_tempInventoryAdjustment.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        inventoryAdjustmentList = New List(Of InventoryAdjustment)
                        ' True selects the AddRs element, which holds the record as QuickBooks
                        ' stored it.
                        WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList, gResponse, True)
                        inventoryAdjustmentList.First.UserData = gUserData
                        SendResponseToDatabase(inventoryAdjustmentList)
                        gOperationResult = "Added"
                        ' The row is marked by the new TxnID from QuickBooks, since the old row
                        ' was just deleted.
                        SetOperationFieldTxnID(TableNameDB, inventoryAdjustmentList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        ' Without a database refresh, the row keeps its original TxnID and is
                        ' marked "Added".
                        SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: InventoryAdjustment. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The validation text takes the place of a response in the response list, next to
                ' whatever request XML the builder currently holds.
                gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "InventoryAdjustment table. TxnID: " & _tempInventoryAdjustment.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. InventoryAdjustment table. TxnID:" & _tempInventoryAdjustment.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempInventoryAdjustment As InventoryAdjustment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _checkBeforeSend As String = _tempInventoryAdjustment.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' Each pass rebuilds the whole request. Status 3200 means the EditSequence sent
                ' was out of date, so the loop repeats for as long as QuickBooks keeps returning
                ' 3200.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempInventoryAdjustment.BuildXml_ModRq()
                    ' A build failure always marks the row "Error" and leaves without sending.
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of InventoryAdjustment)
                    ' The ModRs is parsed only to take the current EditSequence. A response
                    ' without a record makes First throw, which goes to the Catch below.
                    WalkInventoryAdjustmentQueryRs(_modRs, gResponse, False, True)
                    _tempInventoryAdjustment.EditSequence = _modRs.First.EditSequence
                Loop
                ' The result is first set from severity, then replaced by "Updated" on success or
                ' "Error" on failure below.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gResponse))
                ' Reached after any status other than 3200. Only one request and response pair is
                ' recorded, for the last pass.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        inventoryAdjustmentList = New List(Of InventoryAdjustment)
                        ' The ModRs record replaces the database row, keeping the UserData that
                        ' UpdateQB put in gUserData.
                        WalkInventoryAdjustmentQueryRs(inventoryAdjustmentList, gResponse, False, True)
                        inventoryAdjustmentList.First.UserData = gUserData
                        SendResponseToDatabase(inventoryAdjustmentList)
                        SetOperationFieldTxnID(TableNameDB, inventoryAdjustmentList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        ' Without a database refresh, the row is marked "Updated" only when
                        ' gSetOperationFieldToResult is set.
                        SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: InventoryAdjustment. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed, so nothing was sent. The reason is recorded in place of a
                ' response.
                gRequestXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInventoryAdjustment.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "InventoryAdjustment table. TxnID: " & _tempInventoryAdjustment.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInventoryAdjustment.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. InventoryAdjustment table. TxnID:" & _tempInventoryAdjustment.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated).
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_inventoryAdjustmentList As List(Of InventoryAdjustment))
        For Each _record As InventoryAdjustment In _inventoryAdjustmentList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the write, so progress includes records whose write fails.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: InventoryAdjustment")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The last argument is True when user data is supported, append mode is empty or
                ' the table already had rows. WriteRow returning True is counted as an update, and
                ' False as an insert.
                If WriteRow(TableNameDB, "TxnID", InventoryAdjustmentColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' A failed record is logged and skipped. The loop goes on with the next record.
                glog.LogEntry(gError, "Error Populating database. InventoryAdjustment TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child rows are handled only after every parent row has been written.
        If gSupportSubTablesPopulate Then
            For Each _record As InventoryAdjustment In _inventoryAdjustmentList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' A record's old lines are always deleted first, so a record that now has no
                    ' lines ends up with none in the child table.
                    DeleteChildRecordFromDB("inventoryadjustmentlineret", _record.TxnID)
                    If _record.inventoryAdjustmentLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("InventoryAdjustmentLineRet")
                        RaiseEvent StatusEvent("Sending to database: InventoryAdjustmentLineRet")
                        Dim _count0 As Integer = 0
                        For Each _line As InventoryAdjustmentLineRet In _record.inventoryAdjustmentLineRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.inventoryAdjustmentLineRetList.Count)
                            ' Lines are written with no key column and False, and the result is
                            ' not added to gRowsAdded or gRowsUpdated.
                            WriteRow("inventoryadjustmentlineret", "", InventoryAdjustmentLineRetColumns(_line), False)
                        Next
                        ' The empty name tells the front-end that this record's child output is
                        ' finished.
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, "Error Populating database child tables. InventoryAdjustment TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
    End Sub

    'Columns of the inventoryadjustment table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function InventoryAdjustmentColumns(_row As InventoryAdjustment) As List(Of String())
        ' The order is the order of the columns written. TxnID is the column WriteRow is told to
        ' match on in SendResponseToDatabase.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"TxnNumber", "i", _row.TxnNumber},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"InvSiteRef_ListID", "t", _row.InvSiteRef_ListID},
            New String() {"InvSiteRef_FullName", "t", _row.InvSiteRef_FullName},
            New String() {"TxnDate", "d", _row.TxnDate},
            New String() {"RefNumber", "t", _row.RefNumber},
            New String() {"CustomerRef_ListID", "t", _row.CustomerRef_ListID},
            New String() {"CustomerRef_FullName", "t", _row.CustomerRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"Memo", "t", _row.Memo},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function

    'Columns of the inventoryadjustmentlineret table for one line.
    Private Function InventoryAdjustmentLineRetColumns(_row As InventoryAdjustmentLineRet) As List(Of String())
        ' PARENT_IDKEY holds the parent's TxnID. That is what DeleteChildRecordFromDB and
        ' GetDataRecordsByTableChildName use to find a record's lines.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"ItemRef_ListID", "t", _row.ItemRef_ListID},
            New String() {"ItemRef_FullName", "t", _row.ItemRef_FullName},
            New String() {"SerialNumber", "t", _row.SerialNumber},
            New String() {"LotNumber", "t", _row.LotNumber},
            New String() {"CountAdjustment", "t", _row.CountAdjustment},
            New String() {"NewQuantity", "n", _row.NewQuantity},
            New String() {"QuantityDifference", "n", _row.QuantityDifference},
            New String() {"NewValue", "n", _row.NewValue},
            New String() {"ValueDifference", "n", _row.ValueDifference},
            New String() {"SerialNumberAddedOrRemoved", "t", _row.SerialNumberAddedOrRemoved},
            New String() {"InvSiteLocRef_ListID", "t", _row.InvSiteLocRef_ListID},
            New String() {"InvSiteLocRef_FullName", "t", _row.InvSiteLocRef_FullName},
            New String() {"InventoryAdjustmentLineType", "t", _row.InventoryAdjustmentLineType},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the InventoryAdjustmentQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _inventoryAdjustmentList.
    Private Sub WalkInventoryAdjustmentQueryRs(_inventoryAdjustmentList As List(Of InventoryAdjustment), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel leaves the list as it is, and the caller then writes whatever it already
            ' holds.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver, the parser does not fetch external resources referenced by the
            ' response.
            xmldoc.XmlResolver = Nothing
            ' An empty _Response falls back to the global gResponse.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' If both flags are True, AddRs wins.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("InventoryAdjustmentAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("InventoryAdjustmentModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("InventoryAdjustmentQueryRs")
            End If
            If nodelist.Count > 0 Then
                ' The first matching element becomes the global gResponseNode.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The path starts with "//", so it selects every InventoryAdjustmentRet in the
                ' whole document, not only those under gResponseNode.
                Dim ListInventoryAdjustmentRet As XmlNodeList = gResponseNode.SelectNodes("//InventoryAdjustmentRet")
                For rCtr As Integer = 0 To ListInventoryAdjustmentRet.Count - 1
                    If gCancel Then Exit Sub
                    WalkInventoryAdjustmentRet(ListInventoryAdjustmentRet.Item(rCtr), _inventoryAdjustmentList)
                Next
            End If
        Catch ex As Exception
            ' A parse error is logged and recorded. Records added before the error stay in the
            ' list and are still written by the caller.
            glog.LogEntry(gError, "Error Parsing InventoryAdjustment Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkInventoryAdjustmentQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one InventoryAdjustmentRet into a InventoryAdjustment with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkInventoryAdjustmentRet(ByVal InventoryAdjustmentRet As XmlNode, _inventoryAdjustmentList As List(Of InventoryAdjustment))
        Try
            If gCancel Then Exit Sub
            ' A missing node adds nothing to the list.
            If InventoryAdjustmentRet Is Nothing Then Exit Sub
            Dim _record As New InventoryAdjustment
            With _record
                ' Each field is read by a path relative to this node, so elements of other records
                ' are never mixed in.
                If InventoryAdjustmentRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = InventoryAdjustmentRet.SelectSingleNode("./TxnID").InnerText
                ' Timestamps and TxnDate go through DateTimeFromQBToDB before they are stored. The
                ' other fields keep the element text as is.
                If InventoryAdjustmentRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(InventoryAdjustmentRet.SelectSingleNode("./TimeCreated").InnerText)
                If InventoryAdjustmentRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(InventoryAdjustmentRet.SelectSingleNode("./TimeModified").InnerText)
                If InventoryAdjustmentRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = InventoryAdjustmentRet.SelectSingleNode("./EditSequence").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = InventoryAdjustmentRet.SelectSingleNode("./TxnNumber").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = InventoryAdjustmentRet.SelectSingleNode("./AccountRef/ListID").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = InventoryAdjustmentRet.SelectSingleNode("./AccountRef/FullName").InnerText
                ' The InventorySiteRef element maps to the InvSiteRef fields.
                If InventoryAdjustmentRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = InventoryAdjustmentRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = InventoryAdjustmentRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(InventoryAdjustmentRet.SelectSingleNode("./TxnDate").InnerText)
                If InventoryAdjustmentRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = InventoryAdjustmentRet.SelectSingleNode("./RefNumber").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = InventoryAdjustmentRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = InventoryAdjustmentRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = InventoryAdjustmentRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = InventoryAdjustmentRet.SelectSingleNode("./ClassRef/FullName").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = InventoryAdjustmentRet.SelectSingleNode("./Memo").InnerText
                If InventoryAdjustmentRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = InventoryAdjustmentRet.SelectSingleNode("./ExternalGUID").InnerText
            End With
            ' Lines are taken only from direct children, in document order.
            Dim _nodes0 As XmlNodeList = InventoryAdjustmentRet.SelectNodes("./InventoryAdjustmentLineRet")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New InventoryAdjustmentLineRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node0.SelectSingleNode("./TxnLineID").InnerText
                    If _node0.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = _node0.SelectSingleNode("./ItemRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = _node0.SelectSingleNode("./ItemRef/FullName").InnerText
                    If _node0.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = _node0.SelectSingleNode("./SerialNumber").InnerText
                    If _node0.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = _node0.SelectSingleNode("./LotNumber").InnerText
                    If _node0.SelectSingleNode("./CountAdjustment") IsNot Nothing Then .CountAdjustment = _node0.SelectSingleNode("./CountAdjustment").InnerText
                    ' Quantity and value fields are kept as text here. They are written as
                    ' decimals through kind n in InventoryAdjustmentLineRetColumns.
                    If _node0.SelectSingleNode("./NewQuantity") IsNot Nothing Then .NewQuantity = _node0.SelectSingleNode("./NewQuantity").InnerText
                    If _node0.SelectSingleNode("./QuantityDifference") IsNot Nothing Then .QuantityDifference = _node0.SelectSingleNode("./QuantityDifference").InnerText
                    If _node0.SelectSingleNode("./NewValue") IsNot Nothing Then .NewValue = _node0.SelectSingleNode("./NewValue").InnerText
                    If _node0.SelectSingleNode("./ValueDifference") IsNot Nothing Then .ValueDifference = _node0.SelectSingleNode("./ValueDifference").InnerText
                    If _node0.SelectSingleNode("./SerialNumberAddedOrRemoved") IsNot Nothing Then .SerialNumberAddedOrRemoved = _node0.SelectSingleNode("./SerialNumberAddedOrRemoved").InnerText
                    ' The InventorySiteLocationRef element maps to the InvSiteLocRef fields.
                    If _node0.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = _node0.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If _node0.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = _node0.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                    If _node0.SelectSingleNode("./InventoryAdjustmentLineType") IsNot Nothing Then .InventoryAdjustmentLineType = _node0.SelectSingleNode("./InventoryAdjustmentLineType").InnerText
                End With
                ' Each line is tied to its parent through the TxnID parsed above.
                _line0.PARENT_IDKEY = _record.TxnID
                ' SeqNum is the 1-based position of the line. Example: the third line gets 3,
                ' which is never the -1 that suppresses the column.
                _line0.SeqNum = _i0 + 1
                _record.inventoryAdjustmentLineRetList.Add(_line0)
            Next
            ' The record is added only after all its lines are parsed, so an exception on any line
            ' drops the whole record.
            _inventoryAdjustmentList.Add(_record)
        Catch ex As Exception
            ' Only the exception message is logged for a failed record, without its TxnID.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkInventoryAdjustmentRet", ex.Message)
        End Try
    End Sub

End Class
