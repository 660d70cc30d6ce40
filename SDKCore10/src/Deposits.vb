Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the deposit table and its child tables (depositlineret, cashbackinforet)
''' in step with QuickBooks Deposit transactions.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class Deposits
    'list of Deposit records parsed from QuickBooks
    Public depositList As New List(Of Deposit)
    'list of Deposit records read from the database to send to QuickBooks
    Public depositListToUpd As New List(Of Deposit)

    ''' <summary>
    ''' TableNameQB is the QuickBooks object name given to every request helper, trace and NewError
    ''' call. TableNameDB is the database table name used for create, delete, write and
    ''' operation-field calls. The child tables are named as literals wherever they are used.
    ''' </summary>
    Public Const TableNameQB As String = "Deposit"
    Public Const TableNameDB As String = "deposit"
    ''' <summary>
    ''' EnumTableName goes with TableNameQB into each request builder: the count, full query, date
    ''' range, iterator, refresh, deleted-transaction and by-TxnID requests.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Deposit
    ''' <summary>
    ''' None of the Allows constants or FullPopulate is read inside this class. Callers read them as
    ''' public constants to learn which operations Deposit offers.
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
    ''' RecordEvent carries a running count and a total. While writing to the database these are
    ''' gRecordSent and gtotalRecord. While sending to QuickBooks they are the added, updated or
    ''' deleted count against that operation's planned count for the table.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent is raised each time gCancel is found set. The method that finds it then returns
    ''' False or exits. SendResponseToDatabase is a Sub, so for that method the event is the only
    ''' sign of a cancel.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' ChildTableEvent names the child table whose lines are about to be written. It is raised
    ''' again with "" after the last line of that table for the record.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' ChildRecordEvent counts the lines of one parent record only. The count starts again at 1 for
    ''' each record and each child table.
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' mDepositParsedQueue holds one list per QuickBooks block. Both threads lock on this queue
    ''' object when they enqueue or dequeue.
    ''' </summary>
    Private mDepositParsedQueue As New Queue(Of List(Of Deposit))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' gMyName is passed as the source of every log entry in this class. The exception is
            ' TxnDeleted, which uses its own source name.
            glog.LogEntry(gInfo, "Populating Deposit Table.", gMyName)
            RaiseEvent StatusEvent("Populating Deposit Table.")
            ' gRecordSent is the running count that RecordEvent reports. It is reset before any
            ' path that writes rows, and SendResponseToDatabase only ever adds to it.
            gRecordSent = 0
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A positive NumberOfDayInChunk sends control to the date-window path before any count
            ' is requested. In that case AmountRecordsPerQuery and the threading setting are not
            ' consulted.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' The count arrives as text in gRetCount. When it is "0", the query is skipped and
            ' only the status-message check at the end runs.
            GetRecordCount(TableNameQB, EnumTableName)
            ' If gRetCount is not a number, TryParse fails and the single-request path below is
            ' used anyway.
            If gRetCount <> "0" Then
                ' TryParse also stores the count in gtotalRecord, and PopulateBlockMultiThreat
                ' starts its countdown from that value. Example: with AmountRecordsPerQuery 500, a
                ' count of 1200 goes to a block path, while a count of 500 or less stays on the
                ' single request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between two block paths. One retrieves
                        ' blocks on a second thread while this thread writes them. The other
                        ' fetches and writes each block in turn on this thread.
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
                ' A single request asks for every Deposit at once. The response lands in
                ' gResponse, and an empty string there is treated as a failure just below.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' After GetAttributes, gStatusCode decides the path. "-1" logs an error and
                ' returns False. "0" parses and writes. Any other code falls through to the
                ' message check after the block.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The raw response is traced before parsing, so it is stored even when
                    ' WalkDepositQueryRs later logs a parse error.
                    TracePopulateSave(TableNameQB)
                    WalkDepositQueryRs(depositList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        ' When the table is kept rather than rebuilt, its rows are deleted
                        ' instead. Both branches need gAppendData "del" and an empty
                        ' gTableHasRecords flag. Any other combination leaves existing rows in
                        ' place.
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' The table is prepared before the connection is opened, and
                    ' SendResponseToDatabase needs an open connection. A failure here is reported
                    ' as a cancel, and nothing is written.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The progress total is taken from the parsed list, not from the earlier
                    ' count, so RecordEvent reaches exactly its total.
                    gtotalRecord = depositList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(depositList)
                    Return True
                End If
            End If

            ' Both messages are compared exactly: equality for the first, Contains for the second.
            ' Either one is logged at information level. Any other message is logged as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "Deposit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate Deposit Table. " & gStatusMessage, gMyName)
            End If
            ' This point is reached when the count was "0" or the status code was neither "0" nor
            ' "-1". Every such case returns True, whatever was logged.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Deposit Table. " & ex.Message, gMyName)
            ' NewError records the failure under the table name with a context text and the
            ' exception message. The same pattern is used in every catch block of the class.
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
            ' mRecordCount and depositList are reset here as in the other populate paths. The list
            ' is also recreated for each window inside the loop.
            gRecordSent = 0
            mRecordCount = 0
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Here the table is prepared and the connection opened once, before the loop. Every
            ' window then writes into the same table without clearing it again.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Deposit Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim ToChunkDate As String = ""
            ' BlockDateInChunk is the length of each window in days, added to the window start
            ' with DateAdd.
            Dim BlockDateInChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            Dim from_date As String = gTask.FromDate
            Dim to_date As String = gTask.ToDate
            ' For any macro other than Today or Custom, FromDataMacroToDateRange overwrites
            ' from_date and to_date by reference with that macro's range. Today and Custom use the
            ' task's FromDate and ToDate exactly as stored.
            If DateMacro <> qbReportDateMacro.Today And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, from_date, to_date)
            End If

            While True
                ' A fresh list for each window means SendResponseToDatabase writes only this
                ' window's records. gResponse is cleared so a failed request does not leave the
                ' previous window's response behind.
                depositList = New List(Of Deposit)
                gResponse = ""
                ' ToChunkDate is the start plus N days, formatted by QBFormatDate. Example: start
                ' on day 1 with N = 30 gives an end of day 31. The next window then starts on day
                ' 32.
                ToChunkDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockDateInChunk, DateTime.Parse(from_date)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The request is given the window start, the window end and the overall to_date
                ' together.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, from_date, ToChunkDate, to_date)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Unlike the single-request path there is no empty-response check here. The status
                ' code alone decides what happens next.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkDepositQueryRs(depositList)
                    ' gtotalRecord becomes the rows already added or updated plus this window's
                    ' records, so the progress total grows window by window. Example: 120 rows
                    ' written so far and 40 parsed now gives 160.
                    If depositList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated + depositList.Count
                    End If
                    ' A status other than "0" or "-1", such as no matching records in a window,
                    ' skips writing and moves on to the next window.
                    SendResponseToDatabase(depositList)
                End If
                ' The loop ends once a window's end reaches or passes to_date, so the last window
                ' may reach beyond it. Example: to_date on day 40 with 30-day windows gives days 1
                ' to 31, then days 32 to 62, and then the loop stops.
                If DateTime.Parse(ToChunkDate) >= DateTime.Parse(to_date) Then
                    Exit While
                End If
                ' The next window starts the day after the previous end, so no day falls in two
                ' windows.
                from_date = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(ToChunkDate)).ToString)
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk Deposit Table. " & ex.Message, gMyName)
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
            ' Both queues are created new for each run, so nothing left over from an earlier run
            ' is written again.
            mResponseQueue = New Queue(Of String)
            mDepositParsedQueue = New Queue(Of List(Of Deposit))
            mRecordCount = 0
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts, so the first block cannot
            ' be written into a table that is about to be cleared.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb runs on the new thread and fills mDepositParsedQueue. This thread
            ' drains that queue below and writes each block.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            While True
                ' On cancel the retrieval thread is aborted. GetRecordsFromQb catches the
                ' resulting abort exception and returns without logging it.
                If gCancel Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' With an empty queue, the writer waits 10 ms and looks again. It leaves the loop
                ' only once the retrieval thread has ended and the queue is still empty.
                If mDepositParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mDepositParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' remainingRecords drops by one block size per block written. Example: 1200
                ' records in blocks of 500 gives 700, then 200, then -300.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                SyncLock mDepositParsedQueue
                    ' The dequeue holds the same lock the retrieval thread takes for Enqueue, so
                    ' the two never change the queue at the same moment.
                    depositList = mDepositParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(depositList)
                depositList = New List(Of Deposit)
                ' The early exit needs all three conditions together. Otherwise the loop goes on,
                ' and the empty-queue check ends it once retrieval stops.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mDepositParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Deposit Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' Only this populate path also saves an error trace, with an empty second argument.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of Deposit)
        Try
            ' True starts a QuickBooks iterator and returns the first block. Each later request
            ' passes False with gIteratorID to continue that same iterator.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' Each response passes through mResponseQueue. It is enqueued, traced through Peek,
            ' and then dequeued for parsing in the same step.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first block's count plus what the iterator reports as remaining.
            ' Example: 500 returned and 700 remaining gives gtotalRecord 1200 and mRecordCount
            ' 500.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkDepositQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mDepositParsedQueue
                mDepositParsedQueue.Enqueue(_blockList)
            End SyncLock
            ' This event is raised on the retrieval thread, so handlers run on that thread and not
            ' on the caller's.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Blocks are requested until the counted records reach the total read from the first
            ' response.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' While more than 10 responses wait in mResponseQueue, retrieval pauses in 100 ms
                ' steps before asking for more.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list for each block means the list already queued for the writer is never
                ' changed afterwards.
                _blockList = New List(Of Deposit)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkDepositQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mDepositParsedQueue
                    mDepositParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The block's count is added before the zero check. A block of 0 records ends
                ' retrieval even if mRecordCount is still below gtotalRecord, so the loop cannot
                ' go on without progress.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            ' Any other error is logged, and the thread ends. The writer loop then writes whatever
            ' is queued and stops once it sees the thread is no longer alive.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Deposit Table. " & ex.Message, gMyName)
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
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True starts the iterator. The first block comes back in gResponse and is parsed from
            ' there just below.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed before the table is prepared. A cancel at this point
            ' therefore leaves the table untouched.
            WalkDepositQueryRs(depositList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Table preparation happens once, before the first block is written. Later blocks are
            ' written into the same table.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written before the total is known, so its progress events use the
            ' gtotalRecord value set in Populate.
            SendResponseToDatabase(depositList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Example: the first block returns 500 and the iterator reports 700 remaining, so
            ' gtotalRecord is 1200 and mRecordCount is 500. Parse throws on non-numeric text, and
            ' the catch below handles that.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            ' Each pass continues the iterator with gIteratorID, parses the block, writes it and
            ' saves the running count to the trace.
            Do While mRecordCount < gtotalRecord
                depositList = New List(Of Deposit)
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
                ' The count is added before the zero check. An empty block ends the loop without
                ' parsing or writing.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
                WalkDepositQueryRs(depositList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(depositList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Deposit Table. " & ex.Message, gMyName)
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
            glog.LogEntry(gInfo, "Refreshing Deposit Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Deposit Table.")
            gRecordSent = 0
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' When enabled, deletions from QuickBooks are applied before the changed records are
            ' fetched. Errors in that step are only logged, and the refresh carries on.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If
            ' A single refresh request fetches the changed records. Its response is read through
            ' gResponse and gStatusCode in the same way as in Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                ' The trace is saved as a refresh trace, not a populate trace, before the response
                ' is parsed.
                TraceRefreshSave(TableNameQB)
                WalkDepositQueryRs(depositList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The progress total is the number of changed records parsed from this one
                ' response.
                gtotalRecord = depositList.Count
                gRecordSent = 0
                SendResponseToDatabase(depositList)
                Return True
            End If

            ' No-change messages also return False, the same as errors. Only the log level
            ' differs. All three messages are compared as exact text, apart from the Contains
            ' check.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "Deposit table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "Deposit table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing Deposit table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the transactions deleted in QuickBooks to the database.
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' The deleted-transaction response has its own status reader, GetAttributesTxnDeleted,
            ' and its own parser, which fills gTxnDeletedRetList.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' IsTxnDeleted is passed to both deletes of the parent rows. Its value
                    ' afterwards decides whether the deleted transaction is written to the
                    ' TxnDeleted log.
                    Dim IsTxnDeleted As Boolean = True
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        ' For each deleted TxnID, both child tables are cleared first. Then the
                        ' deposit row goes, and then the matching row of the shared transaction
                        ' table.
                        DeleteChildRecordFromDB("depositlineret", _txnDeletedRec.TxnID)
                        DeleteChildRecordFromDB("cashbackinforet", _txnDeletedRec.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _txnDeletedRec.TxnID, IsTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", _txnDeletedRec.TxnID, IsTxnDeleted)
                        If IsTxnDeleted Then
                            glog.LogEntry(gInfo, CStr(_txnDeletedRec.PrintData), "TxnDeleted")
                        End If
                    Next
                End If
                ' This flag is independent of the delete flag. The deleted transactions may be
                ' stored in the database, removed from it, or both.
                If gSendDeletedRecordsToDatabase Then
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_txnDeletedRec)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (depositlineret, cashbackinforet).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Deposit table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Deposit table.")
            gRecordSent = 0
            ' _requestID starts at 1 and goes up once for every record, including records that
            ' fail or have an unknown Operation. Each request therefore carries its position in
            ' the list.
            Dim _requestID As Integer = 1
            ' These lists collect request and response pairs keyed by TxnID for this run only, and
            ' they are filled by the Add, Mod and Delete methods.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            depositListToUpd = New List(Of Deposit)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' depositListToUpd is filled in the order refresh, update, add, delete, and records
            ' are then sent in that same order.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Child rows are loaded by TxnID for every record, so each record carries its lines
            ' before any request is built.
            For Each _record As Deposit In depositListToUpd
                ' One dataReaderObject is reused for each reader in turn. It is closed after
                ' reading, before the next one is opened.
                dataReaderObject = GetDataRecordsByTableChildName("depositlineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New DepositLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.depositLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                dataReaderObject = GetDataRecordsByTableChildName("cashbackinforet", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New CashBackInfoRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.cashBackInfoRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The planned counts come from the table entry of gCurrentTableNameDB. They serve as
            ' the totals in RecordEvent while records are sent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As Deposit In depositListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set for each record before its operation
                    ' runs. RefreshRecords queries by gIDKEYUpdating, and the Add, Mod and Refresh
                    ' paths copy gUserData into the row they rewrite.
                    gIDKEYUpdating = _record.TxnID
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
                    ' The counter goes up on success here and on failure in the catch, so request
                    ' IDs stay in step with list positions.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Deposit table. TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each record. Records already sent stay sent.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved once, after every record has been tried.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' _reader is an Object, so Read and Close are late-bound calls. A reader without those
        ' members fails only when it runs.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New Deposit
                _record.SetDataFromDB(dataReaderObject)
                depositListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempDeposit As Deposit)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The request is made by gIDKEYUpdating, which UpdateQB set to this record's TxnID.
            SendRequestToQB_TxnID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success means any severity other than "Error" together with a non-empty response.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                depositList = New List(Of Deposit)
                WalkDepositQueryRs(depositList, gResponse)
                ' First throws when the response holds no DepositRet. The catch below logs that
                ' case for this TxnID.
                depositList.First.UserData = gUserData
                SendResponseToDatabase(depositList)
                gOperationResult = "Refreshed"
                ' gOperationResult is set just before SetOperationFieldTxnID, the same order used
                ' throughout this class.
                SetOperationFieldTxnID(TableNameDB, depositList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match message gets an extra warning, and then the general error is logged
                ' and recorded as for any failure.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Deposit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database Deposit Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempDeposit As Deposit)
        Try
            ' In trial mode nothing is sent, and only a warning is logged. The Operation field is
            ' left as it was.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempDeposit.TxnID, TableNameQB)
            ' The request and the response are recorded whatever the outcome. The stored response
            ' text has gResponseQBError appended to it.
            gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse & gResponseQBError))
            ' Only status "0" counts as deleted. Any other code is recorded as an error under
            ' gIDKEYUpdating.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempDeposit.TxnID, gMyName)
                ' Without gRefreshDatabase the record is gone from QuickBooks, but its rows remain
                ' in the database.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempDeposit.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempDeposit.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Deposit. Record: " & _tempDeposit.TxnID & ". " & gStatusMessage, gMyName)
                ' The Operation field is set to Error only when gSetOperationFieldToResult is on.
                ' The error itself is always recorded.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows.
    Private Sub DeleteRecordRows(_TxnID As String)
        ' The parent row is deleted first, then the child rows of both tables for the same TxnID.
        DeleteTxnRecordFromDB(TableNameDB, _TxnID)
        DeleteChildRecordFromDB("depositlineret", _TxnID)
        DeleteChildRecordFromDB("cashbackinforet", _TxnID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new TxnID.
    Private Sub AddRecords(_tempDeposit As Deposit, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns "" when the record may be sent. Any other return value
            ' is the error text, which is then logged and stored as the response.
            Dim _checkBeforeSend As String = _tempDeposit.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The request is built as header, body, footer in gXmlBuilder. BuildXml_AddRq also
                ' returns "" on success, or an error text.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempDeposit.BuildXml_AddRq()
                ' A body that fails to build marks the Operation field as Error regardless of
                ' gSetOperationFieldToResult, and nothing is sent.
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends what gXmlBuilder holds. The response is stored in gResponse
                ' for GetAttributesFromAddRs and the parsing below.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error text forces the result to "Error". Otherwise the result is
                ' the status severity.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse))
                ' Success needs a severity other than "Error" and a non-empty response. Both are
                ' set by the call above.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's TxnID is replaced by the record of the add response
                        DeleteRecordRows(_tempDeposit.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        depositList = New List(Of Deposit)
                        ' True selects the DepositAddRs element, so the record is parsed with the
                        ' TxnID that QuickBooks just assigned.
                        WalkDepositQueryRs(depositList, gResponse, True)
                        ' The UserData read from the database is kept on the row that replaces the
                        ' old one.
                        depositList.First.UserData = gUserData
                        SendResponseToDatabase(depositList)
                        gOperationResult = "Added"
                        ' The Operation field is set on the new TxnID, because the row under the
                        ' old TxnID was deleted.
                        SetOperationFieldTxnID(TableNameDB, depositList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        ' Without refresh, the row keeps its database TxnID, and only its
                        ' Operation field records the result.
                        SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Deposit. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Nothing was sent. The check text is stored as the response of this TxnID, and
                ' NewError records it.
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "Deposit table. TxnID: " & _tempDeposit.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempDeposit As Deposit, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The same two-stage check as in AddRecords: CheckBeforeSend_ModRq, then
            ' BuildXml_ModRq, each returning "" on success.
            Dim _checkBeforeSend As String = _tempDeposit.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The request is rebuilt and sent again as long as the status is "3200". Each
                ' time, the EditSequence from the DepositModRs is copied into the record, and any
                ' other status leaves the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempDeposit.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of Deposit)
                    WalkDepositQueryRs(_modRs, gResponse, False, True)
                    ' First throws if the 3200 response holds no DepositRet. The exception ends
                    ' the loop, and the catch below logs it.
                    _tempDeposit.EditSequence = _modRs.First.EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before both branches, so whichever branch runs writes that
                    ' value to the Operation field.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        depositList = New List(Of Deposit)
                        ' The modified record is parsed from DepositModRs, so the database row
                        ' takes the EditSequence and TimeModified that QuickBooks returned.
                        WalkDepositQueryRs(depositList, gResponse, False, True)
                        depositList.First.UserData = gUserData
                        SendResponseToDatabase(depositList)
                        SetOperationFieldTxnID(TableNameDB, depositList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Deposit. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "Deposit table. TxnID: " & _tempDeposit.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated).
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_depositList As List(Of Deposit))
        For Each _record As Deposit In _depositList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent keeps counting across calls, and the callers reset it. In the block
                ' and window paths it therefore runs across all blocks.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: Deposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' WriteRow matches the row on TxnID, and a True result is counted as an update,
                ' False as an insert. The last argument is True when user data is supported,
                ' gAppendData is empty, or the table already had records.
                If WriteRow(TableNameDB, "TxnID", DepositColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. Deposit TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child rows are written only after every parent row, and only when sub-table populate is
        ' enabled.
        If gSupportSubTablesPopulate Then
            For Each _record As Deposit In _depositList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The child rows of the TxnID are deleted and then written again. A record
                    ' with no lines still loses its old lines.
                    DeleteChildRecordFromDB("depositlineret", _record.TxnID)
                    If _record.depositLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("DepositLineRet")
                        RaiseEvent StatusEvent("Sending to database: DepositLineRet")
                        Dim _count0 As Integer = 0
                        For Each _line As DepositLineRet In _record.depositLineRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.depositLineRetList.Count)
                            ' Child rows are written with an empty key column and False, so each
                            ' line goes in as a new row.
                            WriteRow("depositlineret", "", DepositLineRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                    DeleteChildRecordFromDB("cashbackinforet", _record.TxnID)
                    If _record.cashBackInfoRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("CashBackInfoRet")
                        RaiseEvent StatusEvent("Sending to database: CashBackInfoRet")
                        Dim _count1 As Integer = 0
                        For Each _line As CashBackInfoRet In _record.cashBackInfoRetList
                            _count1 += 1
                            RaiseEvent ChildRecordEvent(_count1, _record.cashBackInfoRetList.Count)
                            WriteRow("cashbackinforet", "", CashBackInfoRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, "Error Populating database child tables. Deposit TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
    End Sub

    'Columns of the deposit table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function DepositColumns(_row As Deposit) As List(Of String())
        ' Each entry is a column, a kind and a value, for example {"DepositTotal", "n", ...} for a
        ' decimal. LSData is derived from TimeCreated and TimeModified by LSDataValue.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"TxnNumber", "i", _row.TxnNumber},
            New String() {"TxnDate", "d", _row.TxnDate},
            New String() {"DepositToAccountRef_ListID", "t", _row.DepositToAccountRef_ListID},
            New String() {"DepositToAccountRef_FullName", "t", _row.DepositToAccountRef_FullName},
            New String() {"Memo", "t", _row.Memo},
            New String() {"DepositTotal", "n", _row.DepositTotal},
            New String() {"CurrencyRef_ListID", "t", _row.CurrencyRef_ListID},
            New String() {"CurrencyRef_FullName", "t", _row.CurrencyRef_FullName},
            New String() {"ExchangeRate", "n", _row.ExchangeRate},
            New String() {"DepositTotalInHomeCurrency", "n", _row.DepositTotalInHomeCurrency},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function

    'Columns of the depositlineret table for one line.
    Private Function DepositLineRetColumns(_row As DepositLineRet) As List(Of String())
        ' SeqNum -1 becomes "", and kind "k" writes the column only when it is set. The lines are
        ' tied to their deposit through TxnID and PARENT_IDKEY.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TxnType", "t", _row.TxnType},
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"PaymentTxnLineID", "t", _row.PaymentTxnLineID},
            New String() {"EntityRef_ListID", "t", _row.EntityRef_ListID},
            New String() {"EntityRef_FullName", "t", _row.EntityRef_FullName},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"Memo", "t", _row.Memo},
            New String() {"CheckNumber", "t", _row.CheckNumber},
            New String() {"PaymentMethodRef_ListID", "t", _row.PaymentMethodRef_ListID},
            New String() {"PaymentMethodRef_FullName", "t", _row.PaymentMethodRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"Amount", "n", _row.Amount},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function

    'Columns of the cashbackinforet table for one line.
    Private Function CashBackInfoRetColumns(_row As CashBackInfoRet) As List(Of String())
        ' This table has no TxnID column. Its rows link to the deposit only through PARENT_IDKEY,
        ' which is also what DeleteChildRecordFromDB is given the TxnID for.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"Memo", "t", _row.Memo},
            New String() {"Amount", "n", _row.Amount},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the DepositQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _depositList.
    Private Sub WalkDepositQueryRs(_depositList As List(Of Deposit), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With XmlResolver set to Nothing, external resources named in the response are not
            ' fetched while it loads.
            xmldoc.XmlResolver = Nothing
            ' An explicit _Response is parsed when one is given. Otherwise gResponse is used, so
            ' callers passing nothing rely on the last request left in gResponse.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs is checked before _ModRs, so if both are True the AddRs element wins.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("DepositAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("DepositModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("DepositQueryRs")
            End If
            ' When the element is missing, the list is left unchanged and nothing is logged.
            If nodelist.Count > 0 Then
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative status leaves the list empty. Non-numeric status text makes
                    ' ToInt32 throw, and that is logged as a parse error.
                    Exit Sub
                End If
                ' "//DepositRet" starts at the document root, so every DepositRet in the whole
                ' response is selected, not only those below gResponseNode.
                Dim ListDepositRet As XmlNodeList = gResponseNode.SelectNodes("//DepositRet")
                For rCtr As Integer = 0 To ListDepositRet.Count - 1
                    If gCancel Then Exit Sub
                    WalkDepositRet(ListDepositRet.Item(rCtr), _depositList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Deposit Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkDepositQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one DepositRet into a Deposit with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkDepositRet(ByVal DepositRet As XmlNode, _depositList As List(Of Deposit))
        Try
            If gCancel Then Exit Sub
            If DepositRet Is Nothing Then Exit Sub
            Dim _record As New Deposit
            With _record
                ' Each field is set only when its element exists, and text values are copied as
                ' they stand. TimeCreated, TimeModified and TxnDate go through DateTimeFromQBToDB.
                If DepositRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = DepositRet.SelectSingleNode("./TxnID").InnerText
                If DepositRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(DepositRet.SelectSingleNode("./TimeCreated").InnerText)
                If DepositRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(DepositRet.SelectSingleNode("./TimeModified").InnerText)
                If DepositRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = DepositRet.SelectSingleNode("./EditSequence").InnerText
                If DepositRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = DepositRet.SelectSingleNode("./TxnNumber").InnerText
                If DepositRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(DepositRet.SelectSingleNode("./TxnDate").InnerText)
                If DepositRet.SelectSingleNode("./DepositToAccountRef/ListID") IsNot Nothing Then .DepositToAccountRef_ListID = DepositRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                If DepositRet.SelectSingleNode("./DepositToAccountRef/FullName") IsNot Nothing Then .DepositToAccountRef_FullName = DepositRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                If DepositRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = DepositRet.SelectSingleNode("./Memo").InnerText
                If DepositRet.SelectSingleNode("./DepositTotal") IsNot Nothing Then .DepositTotal = DepositRet.SelectSingleNode("./DepositTotal").InnerText
                If DepositRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = DepositRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                If DepositRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = DepositRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                If DepositRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = DepositRet.SelectSingleNode("./ExchangeRate").InnerText
                If DepositRet.SelectSingleNode("./DepositTotalInHomeCurrency") IsNot Nothing Then .DepositTotalInHomeCurrency = DepositRet.SelectSingleNode("./DepositTotalInHomeCurrency").InnerText
                If DepositRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = DepositRet.SelectSingleNode("./ExternalGUID").InnerText
            End With
            ' DepositLineRet elements are read in document order, and that order becomes their
            ' SeqNum.
            Dim _nodes0 As XmlNodeList = DepositRet.SelectNodes("./DepositLineRet")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New DepositLineRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = _node0.SelectSingleNode("./TxnID").InnerText
                    If _node0.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = _node0.SelectSingleNode("./TxnType").InnerText
                    If _node0.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node0.SelectSingleNode("./TxnLineID").InnerText
                    If _node0.SelectSingleNode("./PaymentTxnLineID") IsNot Nothing Then .PaymentTxnLineID = _node0.SelectSingleNode("./PaymentTxnLineID").InnerText
                    If _node0.SelectSingleNode("./EntityRef/ListID") IsNot Nothing Then .EntityRef_ListID = _node0.SelectSingleNode("./EntityRef/ListID").InnerText
                    If _node0.SelectSingleNode("./EntityRef/FullName") IsNot Nothing Then .EntityRef_FullName = _node0.SelectSingleNode("./EntityRef/FullName").InnerText
                    If _node0.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node0.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node0.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node0.SelectSingleNode("./AccountRef/FullName").InnerText
                    If _node0.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = _node0.SelectSingleNode("./Memo").InnerText
                    If _node0.SelectSingleNode("./CheckNumber") IsNot Nothing Then .CheckNumber = _node0.SelectSingleNode("./CheckNumber").InnerText
                    If _node0.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = _node0.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If _node0.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = _node0.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                    If _node0.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _node0.SelectSingleNode("./ClassRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _node0.SelectSingleNode("./ClassRef/FullName").InnerText
                    If _node0.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node0.SelectSingleNode("./Amount").InnerText
                End With
                ' PARENT_IDKEY ties each line to its deposit's TxnID. SeqNum is the 1-based
                ' position, so the third line gets 3.
                _line0.PARENT_IDKEY = _record.TxnID
                _line0.SeqNum = _i0 + 1
                _record.depositLineRetList.Add(_line0)
            Next
            Dim _nodes1 As XmlNodeList = DepositRet.SelectNodes("./CashBackInfoRet")
            For _i1 As Integer = 0 To _nodes1.Count - 1
                Dim _line1 As New CashBackInfoRet
                Dim _node1 As XmlNode = _nodes1.Item(_i1)
                With _line1
                    If _node1.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node1.SelectSingleNode("./TxnLineID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node1.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node1.SelectSingleNode("./AccountRef/FullName").InnerText
                    If _node1.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = _node1.SelectSingleNode("./Memo").InnerText
                    If _node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node1.SelectSingleNode("./Amount").InnerText
                End With
                ' Cash-back lines get the same parent key and their own 1-based numbering, which
                ' starts again at 1.
                _line1.PARENT_IDKEY = _record.TxnID
                _line1.SeqNum = _i1 + 1
                _record.cashBackInfoRetList.Add(_line1)
            Next
            ' The record is added only after all its lines are read. An exception anywhere in the
            ' record skips the whole record, and the remaining records are still parsed.
            _depositList.Add(_record)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkDepositRet", ex.Message)
        End Try
    End Sub

End Class
