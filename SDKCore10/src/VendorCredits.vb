Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the vendorcredit table and its child tables (linkedtxnret, expenselineret, itemlineret, itemgrouplineret)
''' in step with QuickBooks VendorCredit transactions.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class VendorCredits
    'list of VendorCredit records parsed from QuickBooks
    Public vendorCreditList As New List(Of VendorCredit)
    'list of VendorCredit records read from the database to send to QuickBooks
    Public vendorCreditListToUpd As New List(Of VendorCredit)

    ''' <summary>
    ''' QuickBooks-side name of the table. It is handed to every request builder, to GetAttributes
    ''' and to the NewError and Trace calls. It also matches the literal element names
    ''' VendorCreditQueryRs, VendorCreditAddRs and VendorCreditModRs that WalkVendorCreditQueryRs
    ''' searches for.
    ''' </summary>
    Public Const TableNameQB As String = "VendorCredit"
    ''' <summary>
    ''' Lowercase database name of the parent table. It is used for table creation, row deletion,
    ''' WriteRow and the lookups of rows to send to QuickBooks. The four child tables are named by
    ''' literals in the methods that touch them.
    ''' </summary>
    Public Const TableNameDB As String = "vendorcredit"
    ''' <summary>
    ''' Enumeration value sent with TableNameQB to the request senders, so both the text name and
    ''' the typed name describe the same table.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.VendorCredit
    ''' <summary>
    ''' Capability flags for this table, all five True. Being Const, they are fixed when the class
    ''' is compiled and cannot be changed per run or per task.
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
    ''' Progress as (done, total). During a populate or refresh the total is gtotalRecord. During
    ''' UpdateQB it is the delete, add or update count read from the table list for the operation
    ''' that just succeeded.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time gCancel is seen, and also when the database connection cannot be opened, so
    ''' the front-end treats both the same way.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Carries the name of the child table being written, then an empty name once that table's
    ''' lines for the current record are done.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' Position of the line being written within the current record and that record's line count.
    ''' For example, the second of five expense lines reports (2, 5).
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Shared by the retrieval thread, which enqueues, and the writing thread, which dequeues. Both
    ''' calls are made inside SyncLock on this same queue object. Populate by block with threads
    ''' replaces the queue before starting, so blocks from an earlier run cannot leak in.
    ''' </summary>
    Private mVendorCreditParsedQueue As New Queue(Of List(Of VendorCredit))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' Entry point for a full load. It chooses one of four paths: date windows, threaded
            ' blocks, sequential blocks, or a single request. Each path prepares the table and
            ' writes through SendResponseToDatabase.
            glog.LogEntry(gInfo, "Populating VendorCredit Table.", gMyName)
            RaiseEvent StatusEvent("Populating VendorCredit Table.")
            ' The progress counter is reset here because SendResponseToDatabase adds one per
            ' record it handles. Without the reset, counts from an earlier table would carry over.
            gRecordSent = 0
            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancel is checked before any QuickBooks call, so a cancelled run sends no request at
            ' all.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The date-window path is chosen before any record count is asked for, so in that mode
            ' AmountRecordsPerQuery and the count request play no part.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' The count comes back as text in gRetCount. It is compared to "0" as text, so any
            ' other text, even non-numeric, enters the branch below. For example, "2500" with
            ' AmountRecordsPerQuery 1000 takes a block path, while "800" falls through to the
            ' single request.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' TryParse writes gtotalRecord whether or not the block path is taken. If
                ' gRetCount is not numeric, the parse fails, gtotalRecord is left at 0, and the
                ' code goes on to the single request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading selects between retrieving on a second thread
                        ' while writing, and strict fetch-then-write. Both block methods return
                        ' their own result straight to the caller.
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
                ' Single request path: the whole table comes back in one response held in
                ' gResponse.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means no reply came back at all. The reason is expected in
                ' gStatusMessage, which is logged before returning False.
                If gResponse = "" Then
                    glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status of the response for this table into gStatusCode,
                ' gStatusMessage and related globals. "-1" fails the populate and "0" leads to
                ' parsing. Any other code skips both branches and reaches the message check after
                ' the outer If.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The trace is saved before parsing, so the raw response is kept even if the
                    ' walk then fails part way.
                    TracePopulateSave(TableNameQB)
                    ' No response argument is passed, so the walk parses gResponse, the reply just
                    ' received.
                    WalkVendorCreditQueryRs(vendorCreditList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' In "del" mode on a table found without records, the table is either
                        ' rebuilt from scratch or emptied of its rows. In any other combination
                        ' the existing rows stay for WriteRow to update or add to.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' The connection is opened after the table work and before any write, because
                    ' SendResponseToDatabase expects it open.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is set to the number of records actually parsed, not the count
                    ' QuickBooks reported, so RecordEvent ends at n of n.
                    gtotalRecord = vendorCreditList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(vendorCreditList)
                    ' True is returned even when single rows failed. SendResponseToDatabase logs
                    ' each failed row and moves on without telling the caller.
                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was neither "0" nor "-1". Only
            ' these two messages count as an empty or unsupported table worth an info entry. Every
            ' other message is a warning, yet both return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "VendorCredit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate VendorCredit Table. " & gStatusMessage, gMyName)
            End If
            ' A table that could not be populated for a non-fatal reason does not fail the caller.
            ' Only cancel, a missing reply, status -1, a missing connection or an exception return
            ' False.
            Return True
        Catch ex As Exception
            ' An exception anywhere in the path, including inside the chosen block method, which
            ' catches its own, ends here with False and an entry from NewError.
            glog.LogEntry(gError, "Error Populating VendorCredit Table. " & ex.Message, gMyName)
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
            ' The record counters are reset because every window adds to the same running totals
            ' through SendResponseToDatabase.
            gRecordSent = 0
            mRecordCount = 0
            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared once, before the first window, so later windows add to it
            ' rather than wiping what earlier windows wrote.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' One connection serves every window. If it cannot be opened, the error is both logged
            ' and recorded with NewError before the run is cancelled.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating VendorCredit Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim ToChunkDate As String = ""
            ' Number of days added to a window's start to get its end. A window therefore covers
            ' N+1 calendar days counting both ends.
            Dim BlockDateInChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            Dim from_date As String = gTask.FromDate
            Dim to_date As String = gTask.ToDate
            ' For any macro other than Today and Custom, both variables are handed to
            ' FromDataMacroToDateRange, which turns the macro into a concrete range. For Today and
            ' Custom, the task's own FromDate and ToDate are used as they stand.
            If DateMacro <> qbReportDateMacro.Today And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, from_date, to_date)
            End If

            ' Each pass requests, parses and writes one window before the next is asked for. For
            ' example, N=30 over days 1 to 100 gives windows 1–31, 32–62, 63–93 and 94–124.
            While True
                vendorCreditList = New List(Of VendorCredit)
                ' gResponse is cleared for each window, so if a request yields nothing, an earlier
                ' window's reply is not parsed again.
                gResponse = ""
                ' The window end is from_date plus N days, run through QBFormatDate so it is in
                ' the text form that QuickBooks requests and DateTime.Parse below both accept.
                ToChunkDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockDateInChunk, DateTime.Parse(from_date)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The overall end date is passed as well as the window bounds, so the request
                ' builder has both the window and the task's full range.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, from_date, ToChunkDate, to_date)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' Status -1 aborts the whole run and returns False. Rows from windows already
                ' written stay in the table.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' Other non-zero codes, such as a window with no matching records, skip parsing
                ' and writing but still move on to the next window.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkVendorCreditQueryRs(vendorCreditList)
                    If vendorCreditList.Count > 0 Then
                        ' The progress total grows window by window: rows already added or updated
                        ' plus this window's records. For example, 120 written earlier and 40
                        ' parsed now gives a total of 160.
                        gtotalRecord = gRowsAdded + gRowsUpdated + vendorCreditList.Count
                    End If
                    SendResponseToDatabase(vendorCreditList)
                End If
                ' The loop stops once a window's end reaches or passes to_date. In the example of
                ' windows over days 1 to 100, the fourth window ends on day 124, which is at or
                ' past 100, so the loop exits.
                If DateTime.Parse(ToChunkDate) >= DateTime.Parse(to_date) Then
                    Exit While
                End If
                ' The next window starts the day after this one ends, so consecutive windows
                ' neither overlap nor leave a gap.
                from_date = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(ToChunkDate)).ToString)
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk VendorCredit Table. " & ex.Message, gMyName)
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
            ' Both queues are replaced so nothing left from an earlier threaded run reaches this
            ' one.
            mResponseQueue = New Queue(Of String)
            mVendorCreditParsedQueue = New Queue(Of List(Of VendorCredit))
            mRecordCount = 0
            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts, so the first block written
            ' lands in a table already created or emptied.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb runs at the same time as this loop and writes the globals
            ' gResponse, gRetCount, gIteratorID and gtotalRecord. This thread performs every
            ' database write.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            ' The connection is opened on this thread, which is the one that calls
            ' SendResponseToDatabase.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Consumer loop. It polls every 10 ms while the queue is empty, writes each block as
            ' it arrives, and stops once the producer has ended with nothing left to write.
            While True
                If gCancel Then
                    ' Abort ends the retrieval thread. GetRecordsFromQb's handler recognises the
                    ' abort message, or the set gCancel, and returns without logging an error.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If mVendorCreditParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mVendorCreditParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown drops by one block size per block dequeued, starting from the
                ' count Populate read. For example, 2500 with 1000 per query gives 1500, 500 and
                ' then -500 after the third block.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Dequeue is locked on the same object the producer locks for Enqueue, so the two
                ' threads never change the queue at once.
                SyncLock mVendorCreditParsedQueue
                    vendorCreditList = mVendorCreditParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(vendorCreditList)
                ' A fresh list replaces the dequeued one after writing, so the next Dequeue does
                ' not reuse a list already written.
                vendorCreditList = New List(Of VendorCredit)
                ' The second way out, checked right after a write. The countdown must be used up,
                ' the producer finished and the queue drained.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mVendorCreditParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat VendorCredit Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' Besides the log and NewError, this path also saves an error trace for the table.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of VendorCredit)
        Try
            ' True starts a new iterator and "" means no iterator id yet. After the call the code
            ' reads gResponse, gRetCount, gIteratorRemainingCount and, later, gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' Each raw reply passes through mResponseQueue. It is peeked for the trace and then
            ' dequeued for parsing in the same step, so the queue holds it only briefly.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first block plus what the iterator reports as remaining. For
            ' example, 1000 returned and 1500 remaining gives 2500, and blocks are fetched while
            ' fewer than 2500 have been counted.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' mRecordCount counts records received from QuickBooks, not rows written. It is what
            ' ends this loop.
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkVendorCreditQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mVendorCreditParsedQueue
                mVendorCreditParsedQueue.Enqueue(_blockList)
            End SyncLock
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Later blocks continue the iterator. Each is parsed into its own list and queued for
            ' the writer.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Waits in 100 ms steps while more than ten raw replies sit in mResponseQueue
                ' before asking for another block.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' False continues the iterator opened by the first call, identified by
                ' gIteratorID.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list per block, because the previous list is now owned by the writing
                ' thread through the parsed queue.
                _blockList = New List(Of VendorCredit)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkVendorCreditQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mVendorCreditParsedQueue
                    mVendorCreditParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' CInt throws on non-numeric text. The exception is caught below, logged, and ends
                ' the thread, after which the writer drains the queue and stops.
                mRecordCount += CInt(gRetCount)
                'an empty block (records deleted meanwhile) ends the retrieval
                If CInt(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            ' A real error ends the thread after logging. The writer sees IsAlive False, writes
            ' whatever is still queued and returns True.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb VendorCredit Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        Try
            ' The counters are reset because the loop below compares mRecordCount with the
            ' iterator total to know when to stop.
            gRecordSent = 0
            mRecordCount = 0
            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True opens a new iterator and returns the first block in gResponse.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed before the table is prepared, so a cancel at this point
            ' leaves the table untouched.
            WalkVendorCreditQueryRs(vendorCreditList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Table preparation happens once, before the first write, so later blocks add to the
            ' table.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VendorCredit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written before the total is known. gtotalRecord at this point
            ' still holds the count Populate parsed, so progress uses that.
            SendResponseToDatabase(vendorCreditList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Records counted so far. For example, 1000 from the first block with 1500 remaining
            ' gives a total of 2500, then two more passes of 1000 and 500.
            mRecordCount += Integer.Parse(gRetCount)
            ' The running count is saved with the trace after each block, so a trace shows how far
            ' the load got.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            ' Runs while fewer records have been received than the first reply announced. Each
            ' pass fetches, parses and writes one block before asking for the next.
            Do While mRecordCount < gtotalRecord
                ' The list is cleared at the top of each pass, so every block writes only its own
                ' records.
                vendorCreditList = New List(Of VendorCredit)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' False continues the same iterator, identified by gIteratorID from the previous
                ' reply.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The block is counted before the zero check. An empty block adds nothing and ends
                ' the loop before an empty parse.
                mRecordCount += Integer.Parse(gRetCount)
                'an empty block (records deleted meanwhile) ends the loop
                If Integer.Parse(gRetCount) = 0 Then Exit Do
                WalkVendorCreditQueryRs(vendorCreditList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(vendorCreditList)
                ' Trace saved with the running count after each block is written.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block VendorCredit Table. " & ex.Message, gMyName)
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
            ' Refresh brings in changes since the last run. Unlike Populate, it does not prepare
            ' the table and does not open the connection itself.
            glog.LogEntry(gInfo, "Refreshing VendorCredit Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing VendorCredit Table.")
            ' Progress counters are reset for this run, as in Populate.
            gRecordSent = 0
            vendorCreditList = New List(Of VendorCredit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are applied first, so rows for transactions deleted in QuickBooks are
            ' removed or recorded, as configured, before the changed records are written.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If
            ' SendRequestToQB_RefreshOperation builds the request for records changed since the
            ' last populate or refresh and leaves the reply in gResponse.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty reply is treated as a failure, the same way as in Populate.
            If gResponse = "" Then
                glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "VendorCredit: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Status "0" is the only path that writes rows and returns True.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkVendorCreditQueryRs(vendorCreditList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total is the number of changed records parsed, so progress runs 1..n over
                ' just those.
                gtotalRecord = vendorCreditList.Count
                gRecordSent = 0
                SendResponseToDatabase(vendorCreditList)
                Return True
            End If

            ' Both branches here return False. The two first messages mean nothing changed, and
            ' the table-prefixed form of the not-found message is logged as info too. Anything
            ' else is logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "VendorCredit table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "VendorCredit table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing VendorCredit table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing VendorCredit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the transactions deleted in QuickBooks to the database.
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' Asks QuickBooks for deleted transactions of this type. Status is read by
            ' GetAttributesTxnDeleted, and WalkTxnDeletedRetQueryRs fills gTxnDeletedRetList.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' Child rows are deleted before the parent row, then the row in the shared
                ' "transaction" table. The order matches DeleteRecordRows with the "transaction"
                ' table added.
                If gDeleteDeletedRecordsFromDatabase Then
                    ' IsTxnDeleted is handed to both DeleteTxnRecordFromDB calls and tested after
                    ' them to decide whether the deleted record's PrintData is logged under the
                    ' TxnDeleted source.
                    Dim IsTxnDeleted As Boolean = True
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        DeleteChildRecordFromDB("linkedtxnret", _txnDeletedRec.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _txnDeletedRec.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _txnDeletedRec.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _txnDeletedRec.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _txnDeletedRec.TxnID, IsTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", _txnDeletedRec.TxnID, IsTxnDeleted)
                        If IsTxnDeleted Then
                            glog.LogEntry(gInfo, CStr(_txnDeletedRec.PrintData), "TxnDeleted")
                        End If
                    Next
                End If
                ' Independent of the delete flag above. With both flags set, rows are removed and
                ' the deleted records are also sent to the database.
                If gSendDeletedRecordsToDatabase Then
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_txnDeletedRec)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged but not raised, so RefreshFromQB goes on to fetch changed records
            ' even when deletion handling fails.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB VendorCredit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (linkedtxnret, expenselineret, itemlineret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. VendorCredit table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. VendorCredit table.")
            gRecordSent = 0
            ' Request ids start at 1 and go up once per row whether it succeeds or throws. For
            ' example, the third row gets id 3 even if the second row failed.
            Dim _requestID As Integer = 1
            ' Each operation appends (TxnID, xml) pairs to these lists, so they are reset at the
            ' start of every run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            vendorCreditListToUpd = New List(Of VendorCredit)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Each reader adds rows to the same list, so rows are handled in this order. A row
            ' returned by more than one reader is added, and sent, once per reader.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Loads each record's lines from the child tables by TxnID, so the XML builders can
            ' send them. itemgrouplineret is not read here.
            For Each _record As VendorCredit In vendorCreditListToUpd
                ' dataReaderObject is one shared field, reused for each child query. It is closed
                ' before the next query reassigns it.
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New LinkedTxn
                        _line.SetDataFromDB(dataReaderObject)
                        _record.linkedTxnList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New ExpenseLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.expenseLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New ItemLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        ' Only lines with no GroupPARENT_IDKEY are attached. Sub-lines of item
                        ' groups, stored in the same table with the group's TxnLineID, stay out of
                        ' itemLineRetList.
                        If _line.GroupPARENT_IDKEY = "" Then _record.itemLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' Totals for RecordEvent are looked up by gCurrentTableNameDB, not TableNameDB, so
            ' that global must name this table when UpdateQB runs.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As VendorCredit In vendorCreditListToUpd
                Try
                    ' These globals must be set before dispatch. RefreshRecords requests by
                    ' gIDKEYUpdating, Add and Mod copy gUserData into the refreshed row, and
                    ' NewError tags errors with the id.
                    gIDKEYUpdating = _record.TxnID
                    gUserData = _record.UserData
                    ' Operation must be exactly one of these four lowercase words.
                    If _record.Operation = "delete" Then
                        ' Each Operation value leads to one helper. A row whose Operation is none
                        ' of the four still uses up a request id and is otherwise skipped.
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
                    ' Incremented on success here and in the catch on failure, so ids stay unique
                    ' per row.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VendorCredit table. TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' An exception from one row is logged with its TxnID and the loop goes on to
                    ' the next row.
                    Continue For
                End Try
                ' Cancel is checked after each row, so the row in progress is finished before
                ' stopping.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' One update trace is saved after all rows are handled.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks VendorCredit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader is typed Object, so Read, Close and SetDataFromDB are bound at run time. It
        ' is stored in the shared dataReaderObject field.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New VendorCredit
                _record.SetDataFromDB(dataReaderObject)
                vendorCreditListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempVendorCredit As VendorCredit)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' Asks QuickBooks for the one transaction whose TxnID is in gIDKEYUpdating.
            SendRequestToQB_TxnID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs a non-empty reply whose severity is not "Error", so a reply with a
            ' warning still refreshes the row.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                vendorCreditList = New List(Of VendorCredit)
                ' The reply is passed explicitly. First below throws if it held no
                ' VendorCreditRet, and that exception is caught and recorded.
                WalkVendorCreditQueryRs(vendorCreditList, gResponse)
                ' The walk never sets UserData, so the value read from the database row is put
                ' back before writing.
                vendorCreditList.First.UserData = gUserData
                SendResponseToDatabase(vendorCreditList)
                ' gOperationResult is set just before SetOperationFieldTxnID, the pattern used
                ' throughout this class to record an outcome in the row's operation field.
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, vendorCreditList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A not-found reply gets an extra warning. Every failure, this one included, is
                ' then logged as an error and recorded with NewError.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "VendorCredit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database VendorCredit Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. VendorCredit table. TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempVendorCredit As VendorCredit)
        Try
            ' In trial mode nothing is sent and the row is left as it was, apart from the warning
            ' in the log.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The delete request and its reply are both recorded under the TxnID. The reply text
            ' has gResponseQBError appended, so QuickBooks error detail is kept with it.
            DeleteTxnRecordFromQB(_tempVendorCredit.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse & gResponseQBError))
            ' Status "0" counts as a successful delete. gRecordDeleted is the running count shown
            ' against gRecordDeleteCount.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVendorCredit.TxnID, gMyName)
                ' With gRefreshDatabase, the parent row and its child rows are removed, since the
                ' transaction no longer exists in QuickBooks.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempVendorCredit.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVendorCredit.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: VendorCredit. Record: " & _tempVendorCredit.TxnID & ". " & gStatusMessage, gMyName)
                ' On failure the operation field is marked "Error" only when
                ' gSetOperationFieldToResult is set. Otherwise the row keeps its Operation value.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VendorCredit table. TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows.
    Private Sub DeleteRecordRows(_TxnID As String)
        ' The parent row is deleted first, then each of the four child tables by the same TxnID.
        ' HandlesDeletedTxnFromQB deletes the same child tables in the opposite order.
        DeleteTxnRecordFromDB(TableNameDB, _TxnID)
        DeleteChildRecordFromDB("linkedtxnret", _TxnID)
        DeleteChildRecordFromDB("expenselineret", _TxnID)
        DeleteChildRecordFromDB("itemlineret", _TxnID)
        DeleteChildRecordFromDB("itemgrouplineret", _TxnID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new TxnID.
    Private Sub AddRecords(_tempVendorCredit As VendorCredit, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' An empty result means the record passed the pre-send checks. Any other text is the
            ' reason it cannot be sent.
            Dim _checkBeforeSend As String = _tempVendorCredit.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' Header, body and footer must be built in this order on gXmlBuilder before
                ' NewSendRequest sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'the builder has logged and recorded its error; the row is marked as a failed add
                _checkBeforeSend = _tempVendorCredit.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply to the add is kept in gResponse, where the attribute reader and the
                ' walk below take it from.
                gResponse = gXmlBuilder.NewSendRequest()
                ' Reads the add reply's status into gStatusSeverity, gStatusMessage and
                ' gResponseQBError.
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error forces "Error". Otherwise the severity is kept as the result,
                ' and it is replaced by "Added" or "Error" below when the operation field is
                ' written.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse))
                ' As in RefreshRecords, a reply with a warning counts as a success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's TxnID is replaced by the record of the add response
                        DeleteRecordRows(_tempVendorCredit.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        vendorCreditList = New List(Of VendorCredit)
                        ' True makes the walk read VendorCreditAddRs. The parsed record carries
                        ' the TxnID that QuickBooks assigned, and that id marks the operation
                        ' field below.
                        WalkVendorCreditQueryRs(vendorCreditList, gResponse, True)
                        vendorCreditList.First.UserData = gUserData
                        SendResponseToDatabase(vendorCreditList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, vendorCreditList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: VendorCredit. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Nothing was sent. The check message is recorded as the reply for this TxnID next
                ' to whatever request text the builder holds.
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "VendorCredit table. TxnID: " & _tempVendorCredit.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VendorCredit table. TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempVendorCredit As VendorCredit, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' An empty result means the record passed the modify pre-send checks.
            Dim _checkBeforeSend As String = _tempVendorCredit.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' Builds and sends the modify, then repeats for as long as the reply's status is
                ' 3200. Each repeat first takes the EditSequence QuickBooks returned, so the next
                ' request carries the current one.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    'the builder has logged and recorded its error; the row is marked as a failed modify
                    _checkBeforeSend = _tempVendorCredit.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of VendorCredit)
                    ' The reply is parsed as VendorCreditModRs. First throws if it has no
                    ' VendorCreditRet, and that exception is caught below.
                    WalkVendorCreditQueryRs(_modRs, gResponse, False, True)
                    ' Only EditSequence is taken from the reply. Every other field of the database
                    ' row is sent again unchanged.
                    _tempVendorCredit.EditSequence = _modRs.First.EditSequence
                Loop
                ' The result is decided from the final reply after any retries.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before both branches, so the refreshed row and the
                    ' operation-field-only path both record it.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        vendorCreditList = New List(Of VendorCredit)
                        ' The modify reply carries the record as QuickBooks now holds it,
                        ' including the new EditSequence, and it replaces the database row.
                        WalkVendorCreditQueryRs(vendorCreditList, gResponse, False, True)
                        vendorCreditList.First.UserData = gUserData
                        SendResponseToDatabase(vendorCreditList)
                        SetOperationFieldTxnID(TableNameDB, vendorCreditList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: VendorCredit. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Nothing was sent. The check message is recorded as the reply for this TxnID.
                gRequestXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempVendorCredit.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "VendorCredit table. TxnID: " & _tempVendorCredit.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVendorCredit.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. VendorCredit table. TxnID:" & _tempVendorCredit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated).
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_vendorCreditList As List(Of VendorCredit))
        ' Two passes: every parent row first, then, when enabled, every record's child tables. A
        ' parent row exists before its lines are written.
        For Each _record As VendorCredit In _vendorCreditList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent goes up before the write, so a row that fails still moves the
                ' progress count forward.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: VendorCredit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The last argument is True when user data is supported, gAppendData is empty or
                ' the table already had records. A True result from WriteRow is counted as an
                ' update and False as an add.
                If WriteRow(TableNameDB, "TxnID", VendorCreditColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. VendorCredit TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child tables are written only when gSupportSubTablesPopulate is set. Otherwise only
        ' parent rows change.
        If gSupportSubTablesPopulate Then
            For Each _record As VendorCredit In _vendorCreditList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Lines are deleted by TxnID before being rewritten, even when the new list is
                    ' empty, so lines removed in QuickBooks disappear from the database.
                    DeleteChildRecordFromDB("linkedtxnret", _record.TxnID)
                    If _record.linkedTxnList.Count > 0 Then
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        Dim _count0 As Integer = 0
                        For Each _line As LinkedTxn In _record.linkedTxnList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.linkedTxnList.Count)
                            ' Child rows are written with no key column and False, so each line is
                            ' written as a new row after the delete above.
                            WriteRow("linkedtxnret", "", LinkedTxnColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                    DeleteChildRecordFromDB("expenselineret", _record.TxnID)
                    If _record.expenseLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        Dim _count1 As Integer = 0
                        For Each _line As ExpenseLineRet In _record.expenseLineRetList
                            _count1 += 1
                            RaiseEvent ChildRecordEvent(_count1, _record.expenseLineRetList.Count)
                            WriteRow("expenselineret", "", ExpenseLineRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                    ' itemlineret is cleared once for the record before both its direct lines and
                    ' its group sub-lines are written, since both kinds share that table.
                    DeleteChildRecordFromDB("itemlineret", _record.TxnID)
                    If _record.itemLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        Dim _count2 As Integer = 0
                        For Each _line As ItemLineRet In _record.itemLineRetList
                            _count2 += 1
                            RaiseEvent ChildRecordEvent(_count2, _record.itemLineRetList.Count)
                            WriteRow("itemlineret", "", ItemLineRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                    DeleteChildRecordFromDB("itemgrouplineret", _record.TxnID)
                    If _record.itemGroupLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim _count3 As Integer = 0
                        For Each _line As ItemGroupLineRet In _record.itemGroupLineRetList
                            _count3 += 1
                            RaiseEvent ChildRecordEvent(_count3, _record.itemGroupLineRetList.Count)
                            ' The group row is written first and then its sub-lines. SeqNum on
                            ' sub-lines restarts at 1 within each group.
                            WriteRow("itemgrouplineret", "", ItemGroupLineRetColumns(_line), False)
                            'the lines of the group go to itemlineret under the transaction, keyed to the group by GroupPARENT_IDKEY
                            For Each _sub As ItemLineRet In _line.itemLineRetList
                                WriteRow("itemlineret", "", ItemLineRetColumns(_sub), False)
                            Next
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    ' A failure stops the rest of this record's child tables. The next record's
                    ' children are still written.
                    glog.LogEntry(gError, "Error Populating database child tables. VendorCredit TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
    End Sub

    'Columns of the vendorcredit table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function VendorCreditColumns(_row As VendorCredit) As List(Of String())
        ' Entries become one row through WriteRow. The three date columns carry text already
        ' converted by DateTimeFromQBToDB, and LSData is computed here from TimeCreated and
        ' TimeModified.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"TxnNumber", "i", _row.TxnNumber},
            New String() {"VendorRef_ListID", "t", _row.VendorRef_ListID},
            New String() {"VendorRef_FullName", "t", _row.VendorRef_FullName},
            New String() {"APAccountRef_ListID", "t", _row.APAccountRef_ListID},
            New String() {"APAccountRef_FullName", "t", _row.APAccountRef_FullName},
            New String() {"IsTaxIncluded", "b", _row.IsTaxIncluded},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"TxnDate", "d", _row.TxnDate},
            New String() {"CreditAmount", "n", _row.CreditAmount},
            New String() {"CurrencyRef_ListID", "t", _row.CurrencyRef_ListID},
            New String() {"CurrencyRef_FullName", "t", _row.CurrencyRef_FullName},
            New String() {"ExchangeRate", "n", _row.ExchangeRate},
            New String() {"CreditAmountInHomeCurrency", "n", _row.CreditAmountInHomeCurrency},
            New String() {"RefNumber", "t", _row.RefNumber},
            New String() {"Memo", "t", _row.Memo},
            New String() {"OpenAmount", "n", _row.OpenAmount},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function

    'Columns of the linkedtxnret table for one line.
    Private Function LinkedTxnColumns(_row As LinkedTxn) As List(Of String())
        ' SeqNum -1 is turned into "", which kind k then leaves unwritten. Lines parsed by
        ' WalkVendorCreditRet carry a 1-based SeqNum.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TxnType", "t", _row.TxnType},
            New String() {"TxnDate", "d", _row.TxnDate},
            New String() {"RefNumber", "t", _row.RefNumber},
            New String() {"LinkType", "t", _row.LinkType},
            New String() {"Amount", "n", _row.Amount},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function

    'Columns of the expenselineret table for one line.
    Private Function ExpenseLineRetColumns(_row As ExpenseLineRet) As List(Of String())
        ' Fifteen custom field columns filled from the line's DataExtRet, followed by the parent
        ' TxnID and the line's position.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"Amount", "n", _row.Amount},
            New String() {"Memo", "t", _row.Memo},
            New String() {"CustomerRef_ListID", "t", _row.CustomerRef_ListID},
            New String() {"CustomerRef_FullName", "t", _row.CustomerRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"BillableStatus", "t", _row.BillableStatus},
            New String() {"SalesRepRef_ListID", "t", _row.SalesRepRef_ListID},
            New String() {"SalesRepRef_FullName", "t", _row.SalesRepRef_FullName},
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

    'Columns of the itemlineret table for one line.
    Private Function ItemLineRetColumns(_row As ItemLineRet) As List(Of String())
        ' Unlike expense lines, item lines also carry GroupPARENT_IDKEY. It is the group's
        ' TxnLineID for sub-lines of an item group, which is how UpdateQB tells them apart.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"ItemRef_ListID", "t", _row.ItemRef_ListID},
            New String() {"ItemRef_FullName", "t", _row.ItemRef_FullName},
            New String() {"SalesRepRef_ListID", "t", _row.SalesRepRef_ListID},
            New String() {"SalesRepRef_FullName", "t", _row.SalesRepRef_FullName},
            New String() {"InvSiteRef_ListID", "t", _row.InvSiteRef_ListID},
            New String() {"InvSiteRef_FullName", "t", _row.InvSiteRef_FullName},
            New String() {"InvSiteLocRef_ListID", "t", _row.InvSiteLocRef_ListID},
            New String() {"InvSiteLocRef_FullName", "t", _row.InvSiteLocRef_FullName},
            New String() {"SerialNumber", "t", _row.SerialNumber},
            New String() {"LotNumber", "t", _row.LotNumber},
            New String() {"Desc", "t", _row.[Desc]},
            New String() {"Quantity", "n", _row.Quantity},
            New String() {"UnitOfMeasure", "t", _row.UnitOfMeasure},
            New String() {"OverrideUOMSetRef_ListID", "t", _row.OverrideUOMSetRef_ListID},
            New String() {"OverrideUOMSetRef_FullName", "t", _row.OverrideUOMSetRef_FullName},
            New String() {"Cost", "n", _row.Cost},
            New String() {"Amount", "n", _row.Amount},
            New String() {"CustomerRef_ListID", "t", _row.CustomerRef_ListID},
            New String() {"CustomerRef_FullName", "t", _row.CustomerRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"BillableStatus", "t", _row.BillableStatus},
            New String() {"LinkedTxnID", "t", _row.LinkedTxnID},
            New String() {"LinkedTxnLineID", "t", _row.LinkedTxnLineID},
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
            New String() {"GroupPARENT_IDKEY", "t", _row.GroupPARENT_IDKEY},
            New String() {"SeqNum", "k", If(_row.SeqNum <> -1, _row.SeqNum.ToString, "")}}
    End Function

    'Columns of the itemgrouplineret table for one line.
    Private Function ItemGroupLineRetColumns(_row As ItemGroupLineRet) As List(Of String())
        ' Group rows have no GroupPARENT_IDKEY of their own. Their sub-lines go to itemlineret
        ' through ItemLineRetColumns.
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
    'Parses the VendorCreditQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _vendorCreditList.
    Private Sub WalkVendorCreditQueryRs(_vendorCreditList As List(Of VendorCredit), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver, XmlDocument does not fetch external DTDs or entities named in the
            ' reply while loading it.
            xmldoc.XmlResolver = Nothing
            ' An explicit reply is parsed when given. Otherwise gResponse is used, which is what
            ' the populate and refresh paths rely on.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs takes precedence if both flags are True. With neither, the query element is
            ' used.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("VendorCreditAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("VendorCreditModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("VendorCreditQueryRs")
            End If
            ' A reply without the chosen element adds nothing and raises no error. The caller sees
            ' an unchanged list.
            If nodelist.Count > 0 Then
                ' gResponseNode is global, so it keeps pointing at this element after the walk
                ' ends.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' Because the path starts with //, the search covers the whole document that
                ' gResponseNode belongs to. Every VendorCreditRet in the reply is therefore
                ' parsed, not only those inside the first element found.
                Dim ListVendorCreditRet As XmlNodeList = gResponseNode.SelectNodes("//VendorCreditRet")
                ' Records are added in the order they appear in the reply. Cancel is checked
                ' before each one.
                For rCtr As Integer = 0 To ListVendorCreditRet.Count - 1
                    If gCancel Then Exit Sub
                    WalkVendorCreditRet(ListVendorCreditRet.Item(rCtr), _vendorCreditList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing VendorCredit Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkVendorCreditQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one VendorCreditRet into a VendorCredit with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkVendorCreditRet(ByVal VendorCreditRet As XmlNode, _vendorCreditList As List(Of VendorCredit))
        Try
            If gCancel Then Exit Sub
            If VendorCreditRet Is Nothing Then Exit Sub
            ' Fields are filled one by one. A record is added to the list only after all its lines
            ' are parsed.
            Dim _record As New VendorCredit
            With _record
                ' TxnID is read first because every line below copies it into PARENT_IDKEY.
                If VendorCreditRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = VendorCreditRet.SelectSingleNode("./TxnID").InnerText
                ' Only TimeCreated, TimeModified and the TxnDate fields pass through
                ' DateTimeFromQBToDB. Every other field is stored as the element's raw text.
                If VendorCreditRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(VendorCreditRet.SelectSingleNode("./TimeCreated").InnerText)
                If VendorCreditRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(VendorCreditRet.SelectSingleNode("./TimeModified").InnerText)
                If VendorCreditRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = VendorCreditRet.SelectSingleNode("./EditSequence").InnerText
                If VendorCreditRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = VendorCreditRet.SelectSingleNode("./TxnNumber").InnerText
                If VendorCreditRet.SelectSingleNode("./VendorRef/ListID") IsNot Nothing Then .VendorRef_ListID = VendorCreditRet.SelectSingleNode("./VendorRef/ListID").InnerText
                If VendorCreditRet.SelectSingleNode("./VendorRef/FullName") IsNot Nothing Then .VendorRef_FullName = VendorCreditRet.SelectSingleNode("./VendorRef/FullName").InnerText
                If VendorCreditRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then .APAccountRef_ListID = VendorCreditRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                If VendorCreditRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then .APAccountRef_FullName = VendorCreditRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                If VendorCreditRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = VendorCreditRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                If VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                If VendorCreditRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(VendorCreditRet.SelectSingleNode("./TxnDate").InnerText)
                If VendorCreditRet.SelectSingleNode("./CreditAmount") IsNot Nothing Then .CreditAmount = VendorCreditRet.SelectSingleNode("./CreditAmount").InnerText
                If VendorCreditRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = VendorCreditRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                If VendorCreditRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = VendorCreditRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                If VendorCreditRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = VendorCreditRet.SelectSingleNode("./ExchangeRate").InnerText
                If VendorCreditRet.SelectSingleNode("./CreditAmountInHomeCurrency") IsNot Nothing Then .CreditAmountInHomeCurrency = VendorCreditRet.SelectSingleNode("./CreditAmountInHomeCurrency").InnerText
                If VendorCreditRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = VendorCreditRet.SelectSingleNode("./RefNumber").InnerText
                If VendorCreditRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = VendorCreditRet.SelectSingleNode("./Memo").InnerText
                If VendorCreditRet.SelectSingleNode("./OpenAmount") IsNot Nothing Then .OpenAmount = VendorCreditRet.SelectSingleNode("./OpenAmount").InnerText
                If VendorCreditRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = VendorCreditRet.SelectSingleNode("./ExternalGUID").InnerText
            End With
            ' Linked transactions become LinkedTxn lines. SeqNum is the 1-based position in the
            ' reply, so the second LinkedTxn gets 2.
            Dim _nodes0 As XmlNodeList = VendorCreditRet.SelectNodes("./LinkedTxn")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New LinkedTxn
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = _node0.SelectSingleNode("./TxnID").InnerText
                    If _node0.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = _node0.SelectSingleNode("./TxnType").InnerText
                    If _node0.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(_node0.SelectSingleNode("./TxnDate").InnerText)
                    If _node0.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = _node0.SelectSingleNode("./RefNumber").InnerText
                    If _node0.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = _node0.SelectSingleNode("./LinkType").InnerText
                    If _node0.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node0.SelectSingleNode("./Amount").InnerText
                End With
                ' The parent key ties the line to the record in the child table and is what
                ' DeleteChildRecordFromDB and the child reads key on.
                _line0.PARENT_IDKEY = _record.TxnID
                _line0.SeqNum = _i0 + 1
                _record.linkedTxnList.Add(_line0)
            Next
            Dim _nodes1 As XmlNodeList = VendorCreditRet.SelectNodes("./ExpenseLineRet")
            For _i1 As Integer = 0 To _nodes1.Count - 1
                Dim _line1 As New ExpenseLineRet
                Dim _node1 As XmlNode = _nodes1.Item(_i1)
                With _line1
                    If _node1.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node1.SelectSingleNode("./TxnLineID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node1.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node1.SelectSingleNode("./AccountRef/FullName").InnerText
                    If _node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node1.SelectSingleNode("./Amount").InnerText
                    If _node1.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = _node1.SelectSingleNode("./Memo").InnerText
                    If _node1.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = _node1.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If _node1.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = _node1.SelectSingleNode("./CustomerRef/FullName").InnerText
                    If _node1.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _node1.SelectSingleNode("./ClassRef/ListID").InnerText
                    If _node1.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _node1.SelectSingleNode("./ClassRef/FullName").InnerText
                    If _node1.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = _node1.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If _node1.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = _node1.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    If _node1.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = _node1.SelectSingleNode("./BillableStatus").InnerText
                    If _node1.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = _node1.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If _node1.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = _node1.SelectSingleNode("./SalesRepRef/FullName").InnerText
                    ' The DataExtRet nodes of the line fill the fifteen custom field slots through
                    ' SetCustomFieldByTableNameQB, called with "Item" as the table name for
                    ' expense lines too.
                    If _node1.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", _node1.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End With
                _line1.PARENT_IDKEY = _record.TxnID
                _line1.SeqNum = _i1 + 1
                _record.expenseLineRetList.Add(_line1)
            Next
            ' Item lines sit directly under VendorCreditRet. Item lines inside groups are read
            ' separately below and kept on the group.
            Dim _nodes2 As XmlNodeList = VendorCreditRet.SelectNodes("./ItemLineRet")
            For _i2 As Integer = 0 To _nodes2.Count - 1
                Dim _line2 As New ItemLineRet
                Dim _node2 As XmlNode = _nodes2.Item(_i2)
                With _line2
                    If _node2.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node2.SelectSingleNode("./TxnLineID").InnerText
                    If _node2.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = _node2.SelectSingleNode("./ItemRef/ListID").InnerText
                    If _node2.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = _node2.SelectSingleNode("./ItemRef/FullName").InnerText
                    If _node2.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = _node2.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If _node2.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = _node2.SelectSingleNode("./SalesRepRef/FullName").InnerText
                    ' The InventorySiteRef and InventorySiteLocationRef elements are stored in the
                    ' shorter InvSite and InvSiteLoc fields.
                    If _node2.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = _node2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If _node2.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = _node2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                    If _node2.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = _node2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If _node2.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = _node2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                    If _node2.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = _node2.SelectSingleNode("./SerialNumber").InnerText
                    If _node2.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = _node2.SelectSingleNode("./LotNumber").InnerText
                    If _node2.SelectSingleNode("./Desc") IsNot Nothing Then .[Desc] = _node2.SelectSingleNode("./Desc").InnerText
                    If _node2.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = _node2.SelectSingleNode("./Quantity").InnerText
                    If _node2.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = _node2.SelectSingleNode("./UnitOfMeasure").InnerText
                    If _node2.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = _node2.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                    If _node2.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = _node2.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                    If _node2.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = _node2.SelectSingleNode("./Cost").InnerText
                    If _node2.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node2.SelectSingleNode("./Amount").InnerText
                    If _node2.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = _node2.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If _node2.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = _node2.SelectSingleNode("./CustomerRef/FullName").InnerText
                    If _node2.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _node2.SelectSingleNode("./ClassRef/ListID").InnerText
                    If _node2.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _node2.SelectSingleNode("./ClassRef/FullName").InnerText
                    If _node2.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = _node2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If _node2.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = _node2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    If _node2.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = _node2.SelectSingleNode("./BillableStatus").InnerText
                    ' The LinkToTxn elements are stored as LinkedTxnID and LinkedTxnLineID.
                    If _node2.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = _node2.SelectSingleNode("./LinkToTxnTxnID").InnerText
                    If _node2.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = _node2.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                    If _node2.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", _node2.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End With
                _line2.PARENT_IDKEY = _record.TxnID
                _line2.SeqNum = _i2 + 1
                _record.itemLineRetList.Add(_line2)
            Next
            ' Item group lines. Each carries its own item lines, read from ItemLineRet elements
            ' nested inside the group element.
            Dim _nodes3 As XmlNodeList = VendorCreditRet.SelectNodes("./ItemGroupLineRet")
            For _i3 As Integer = 0 To _nodes3.Count - 1
                Dim _line3 As New ItemGroupLineRet
                Dim _node3 As XmlNode = _nodes3.Item(_i3)
                With _line3
                    If _node3.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node3.SelectSingleNode("./TxnLineID").InnerText
                    If _node3.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = _node3.SelectSingleNode("./ItemRef/ListID").InnerText
                    If _node3.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = _node3.SelectSingleNode("./ItemRef/FullName").InnerText
                    If _node3.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = _node3.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                    If _node3.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = _node3.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                    If _node3.SelectSingleNode("./Desc") IsNot Nothing Then .[Desc] = _node3.SelectSingleNode("./Desc").InnerText
                    If _node3.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = _node3.SelectSingleNode("./Quantity").InnerText
                    If _node3.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = _node3.SelectSingleNode("./UnitOfMeasure").InnerText
                    If _node3.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = _node3.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                    If _node3.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = _node3.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                    If _node3.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = _node3.SelectSingleNode("./TotalAmount").InnerText
                    If _node3.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", _node3.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End With
                _line3.PARENT_IDKEY = _record.TxnID
                _line3.SeqNum = _i3 + 1
                ' The ./ path keeps the search inside this group, so sub-lines of one group never
                ' end up under another.
                Dim _subNodes3 As XmlNodeList = _node3.SelectNodes("./ItemLineRet")
                For _j As Integer = 0 To _subNodes3.Count - 1
                    Dim _sub As New ItemLineRet
                    Dim _subNode As XmlNode = _subNodes3.Item(_j)
                    With _sub
                        If _subNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _subNode.SelectSingleNode("./TxnLineID").InnerText
                        If _subNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = _subNode.SelectSingleNode("./ItemRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = _subNode.SelectSingleNode("./ItemRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = _subNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = _subNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = _subNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = _subNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = _subNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = _subNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = _subNode.SelectSingleNode("./SerialNumber").InnerText
                        If _subNode.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = _subNode.SelectSingleNode("./LotNumber").InnerText
                        If _subNode.SelectSingleNode("./Desc") IsNot Nothing Then .[Desc] = _subNode.SelectSingleNode("./Desc").InnerText
                        If _subNode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = _subNode.SelectSingleNode("./Quantity").InnerText
                        If _subNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = _subNode.SelectSingleNode("./UnitOfMeasure").InnerText
                        If _subNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = _subNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = _subNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = _subNode.SelectSingleNode("./Cost").InnerText
                        If _subNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _subNode.SelectSingleNode("./Amount").InnerText
                        If _subNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = _subNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = _subNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _subNode.SelectSingleNode("./ClassRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _subNode.SelectSingleNode("./ClassRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = _subNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                        If _subNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = _subNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                        If _subNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = _subNode.SelectSingleNode("./BillableStatus").InnerText
                        If _subNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = _subNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                        If _subNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = _subNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                        If _subNode.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", _subNode.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                    End With
                    _sub.PARENT_IDKEY = _record.TxnID
                    ' The group's TxnLineID marks the sub-line as belonging to a group. UpdateQB
                    ' leaves such lines out of the record's direct item lines.
                    _sub.GroupPARENT_IDKEY = _line3.TxnLineID
                    ' Numbering restarts for each group. For example, the first sub-line of every
                    ' group gets SeqNum 1.
                    _sub.SeqNum = _j + 1
                    _line3.itemLineRetList.Add(_sub)
                Next
                ' The group, with its sub-lines, is attached after all of them are read.
                _record.itemGroupLineRetList.Add(_line3)
            Next
            ' An exception anywhere above drops this record entirely. It is logged, and the
            ' caller's loop continues with the next VendorCreditRet.
            _vendorCreditList.Add(_record)
        Catch ex As Exception
            ' The log entry holds only the exception text, so NewError with the method name is
            ' what identifies where the parse failed.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkVendorCreditRet", ex.Message)
        End Try
    End Sub

End Class
