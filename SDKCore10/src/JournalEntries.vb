Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the journalentry table and its child tables (journaldebitlineret, journalcreditlineret)
''' in step with QuickBooks JournalEntry transactions.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class JournalEntries
    'list of JournalEntry records parsed from QuickBooks
    Public journalEntryList As New List(Of JournalEntry)
    'list of JournalEntry records read from the database to send to QuickBooks
    Public journalEntryListToUpd As New List(Of JournalEntry)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in every request, trace and error record, while
    ''' TableNameDB names the database table used for table creation, row writes, deletes and the
    ''' operation field. Keep the two in step with each other.
    ''' </summary>
    Public Const TableNameQB As String = "JournalEntry"
    Public Const TableNameDB As String = "journalentry"
    ''' <summary>
    ''' EnumTableName is passed alongside TableNameQB to every request helper (count, query,
    ''' refresh, TxnID, deleted query), so both must describe the same QuickBooks object.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.JournalEntry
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
    ''' RecordEvent carries a running count and a total. SendResponseToDatabase raises it with
    ''' gRecordSent and gtotalRecord. DeleteRecords, AddRecords and ModRecords raise it with their
    ''' own per-operation counters and the counts read in UpdateQB.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent is raised wherever gCancel is seen set. It is raised just before the method
    ''' returns False or exits, so the front end learns of the stop even when it happens deep inside
    ''' a loop.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' ChildTableEvent is raised with the child table's name before its lines are written. It is
    ''' raised again with an empty string once they are done, marking the end of that child table.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' ChildRecordEvent counts lines within one parent record only. Its counter starts again at 1
    ''' for every parent, so the total is that record's line count, not the table's.
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Both threads touch this queue: the retrieval thread enqueues and the writing thread
    ''' dequeues, each inside SyncLock on the queue itself. mResponseQueue, by contrast, is filled
    ''' and emptied by the retrieval thread alone.
    ''' </summary>
    Private mJournalEntryParsedQueue As New Queue(Of List(Of JournalEntry))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            ' Logging and the first status event come before any counter is reset, so the front
            ' end sees the table name even if the run is cancelled straight away.
            glog.LogEntry(gInfo, "Populating JournalEntry Table.", gMyName)
            RaiseEvent StatusEvent("Populating JournalEntry Table.")
            ' gRecordSent is shared by all tables. It is reset here so progress for this table
            ' starts at zero instead of continuing from the previous table.
            gRecordSent = 0
            journalEntryList = New List(Of JournalEntry)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' The cancel flag is checked before any QuickBooks request, so a cancel requested
            ' between tables costs no round trip.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The date-chunk path is chosen before the record count is requested, so no count
            ' query is sent when chunking is configured.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' GetRecordCount leaves the count as text in gRetCount. A value of "0" skips both the
            ' block paths and the single request and goes straight to the empty-or-unsupported
            ' logging below.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' If the count does not parse, or is not above AmountRecordsPerQuery, control
                ' falls through to the single request. For example, with AmountRecordsPerQuery
                ' 1000, a count of 2500 takes a block path and a count of 800 takes one request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading picks between overlapping retrieval with
                        ' database writes on two threads and strictly alternating request and
                        ' write on one thread. Both return directly, so the single-request code
                        ' below is skipped.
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
                ' One request without an iterator; the whole table arrives in one response in
                ' gResponse.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means the request itself failed. gStatusMessage is then the
                ' only record of why, and the method reports failure.
                If gResponse = "" Then
                    glog.LogEntry(gError, "JournalEntry: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads gStatusCode and gStatusMessage from the response. "-1" is a
                ' hard failure. "0" means records to write. Any other code drops to the message
                ' check below and still returns True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "JournalEntry: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    ' The raw response is traced before parsing, so it is kept even if parsing
                    ' fails.
                    TracePopulateSave(TableNameQB)
                    WalkJournalEntryQueryRs(journalEntryList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' With gAppendData "del" and a table that had no records flagged, the
                        ' table is either rebuilt from scratch or emptied. In any other mode
                        ' existing rows stay, and SendResponseToDatabase updates or inserts into
                        ' them.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' The connection is opened only after table creation or deletion and after
                    ' parsing. SendResponseToDatabase relies on it already being open and does not
                    ' open one itself.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating JournalEntry Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is set to the parsed count, so progress events read n of the
                    ' records actually received.
                    gtotalRecord = journalEntryList.Count
                    gRecordSent = 0
                    ' Per-record database errors are logged inside SendResponseToDatabase, so this
                    ' path returns True even if some rows failed.
                    SendResponseToDatabase(journalEntryList)
                    Return True
                End If
            End If

            ' The two messages below, not-found and feature-not-enabled, are treated as an empty
            ' or unsupported table and logged as information. Any other message becomes a warning.
            ' Either way True is returned, so the caller goes on with the next table.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "JournalEntry is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate JournalEntry Table. " & gStatusMessage, gMyName)
            End If
            Return True
        Catch ex As Exception
            ' Any exception, from the request, parsing setup or table creation, ends the populate
            ' with False after being logged and recorded through NewError.
            glog.LogEntry(gError, "Error Populating JournalEntry Table. " & ex.Message, gMyName)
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
            ' The counters are reset here because this path is entered from Populate before
            ' Populate resets anything beyond gRecordSent.
            gRecordSent = 0
            mRecordCount = 0
            journalEntryList = New List(Of JournalEntry)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared once, before the first window, so rows from every window are
            ' appended to the same table instead of each window wiping the last.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' The connection is opened before the loop because every window writes its records
            ' straight away.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating JournalEntry Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating JournalEntry Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            ' ToChunkDate holds the end of the current window. It is recomputed from from_date at
            ' the top of each pass.
            Dim ToChunkDate As String = ""
            Dim BlockDateInChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            Dim from_date As String = gTask.FromDate
            Dim to_date As String = gTask.ToDate
            ' Today and Custom use the task's FromDate and ToDate as they stand. Every other macro
            ' is turned into a concrete range by FromDataMacroToDateRange first, so the loop only
            ' ever works with from_date and to_date.
            If DateMacro <> qbReportDateMacro.Today And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, from_date, to_date)
            End If

            While True
                ' A fresh list per window ensures each record is written once. The previous
                ' window's records are not sent again.
                journalEntryList = New List(Of JournalEntry)
                ' gResponse is cleared so a request that produces nothing cannot leave the
                ' previous window's response to be parsed a second time.
                gResponse = ""
                ' The window end is from_date plus NumberOfDayInChunk days, formatted for
                ' QuickBooks. With N = 30, a window starting on day 1 ends on day 31.
                ToChunkDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockDateInChunk, DateTime.Parse(from_date)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The request gets the window start, the window end and the overall end date
                ' together.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, from_date, ToChunkDate, to_date)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' gStatusCode "-1" abandons the whole run. Any other non-zero code, such as a
                ' window with no matching records, skips writing for that window and the loop
                ' continues.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "JournalEntry: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkJournalEntryQueryRs(journalEntryList)
                    ' The progress total grows window by window as rows already added or updated
                    ' plus this window's count. For example, 120 earlier rows plus 40 parsed now
                    ' gives 160. An empty window leaves the total unchanged.
                    If journalEntryList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated + journalEntryList.Count
                    End If
                    SendResponseToDatabase(journalEntryList)
                End If
                ' The loop ends once a window's end reaches or passes to_date. The last window's
                ' computed end may lie beyond to_date; the comparison still stops the loop after
                ' that window.
                If DateTime.Parse(ToChunkDate) >= DateTime.Parse(to_date) Then
                    Exit While
                End If
                ' The next window starts the day after the current end, so windows do not overlap.
                ' With N = 30: days 1–31, then 32–62, and so on.
                from_date = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(ToChunkDate)).ToString)
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk JournalEntry Table. " & ex.Message, gMyName)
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
            ' Both queues are replaced before the retrieval thread starts, so nothing left from an
            ' earlier run can be dequeued and written again.
            mResponseQueue = New Queue(Of String)
            mJournalEntryParsedQueue = New Queue(Of List(Of JournalEntry))
            mRecordCount = 0
            journalEntryList = New List(Of JournalEntry)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is prepared before the retrieval thread starts, so no parsed block can be
            ' written into a table that is about to be recreated or emptied.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' The retrieval thread is started before the database connection is opened, so the
            ' first QuickBooks request runs while the connection is being set up.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating JournalEntry Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            While True
                ' On cancel the retrieval thread is aborted. GetRecordsFromQb's handler recognises
                ' the abort message and returns quietly instead of logging an error.
                If gCancel Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' When nothing is queued, the loop either ends, because the retrieval thread has
                ' finished and left nothing, or sleeps 10 ms and checks again, so this thread does
                ' not spin at full speed.
                If mJournalEntryParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mJournalEntryParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' The countdown moves by the configured block size, not by the size of the block
                ' just taken. With 2500 records and 1000 per query it reads 1500, 500, then -500
                ' after the third block.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Dequeuing is done under the same lock the retrieval thread uses to enqueue, so
                ' the queue is never changed by both threads at once.
                SyncLock mJournalEntryParsedQueue
                    journalEntryList = mJournalEntryParsedQueue.Dequeue
                End SyncLock
                ' All database writes happen on this thread. The retrieval thread only queries and
                ' parses, so the open connection is used from one thread.
                SendResponseToDatabase(journalEntryList)
                journalEntryList = New List(Of JournalEntry)
                ' Both conditions are needed: a countdown at zero alone is not enough while the
                ' retrieval thread may still queue a block. The empty-queue check at the top of
                ' the loop ends the run if the countdown never reaches zero.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mJournalEntryParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat JournalEntry Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' The error trace is saved in addition to the log entry and NewError record, unlike
            ' the other populate paths.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of JournalEntry)
        Try
            ' True starts a new iterator. The call leaves gResponse, gRetCount,
            ' gIteratorRemainingCount and gIteratorID set for this thread to read right after.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' Each raw response passes through mResponseQueue and is peeked for the trace, then
            ' dequeued for parsing on this same thread.
            mResponseQueue.Enqueue(gResponse)
            ' The total is reset from the iterator as the first block's count plus what remains,
            ' replacing the count Populate read. For example, 1000 received and 1500 remaining
            ' gives 2500.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' Parsing into the local block list, not journalEntryList, keeps this thread away from
            ' the list the writing thread is working on.
            WalkJournalEntryQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mJournalEntryParsedQueue
                mJournalEntryParsedQueue.Enqueue(_blockList)
            End SyncLock
            ' A cancel only stops this thread from asking for more blocks. The writing thread sees
            ' gCancel itself and stops writing.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Blocks are requested until the running count of received records reaches the
            ' iterator's total.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Retrieval waits in 100 ms steps while more than 10 raw responses are queued.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' False with gIteratorID continues the iterator started above instead of opening a
                ' new one.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list per block keeps the block already queued, which the writer may be
                ' holding, from being changed.
                _blockList = New List(Of JournalEntry)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkJournalEntryQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mJournalEntryParsedQueue
                    mJournalEntryParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' The count is advanced by what this block returned. A block of 0 ends the loop
                ' even when the total is not reached, so a short iterator cannot loop forever.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                ' An abort triggered by the writer's cancel, or any exception while gCancel is
                ' set, ends the thread without an error entry.
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb JournalEntry Table. " & ex.Message, gMyName)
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
            journalEntryList = New List(Of JournalEntry)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first call (True) starts an iterator and returns the first block of up to
            ' AmountRecordsPerQuery records.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is parsed before the table is prepared, so the table is created or
            ' emptied only after QuickBooks has answered.
            WalkJournalEntryQueryRs(journalEntryList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating JournalEntry Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written before the iterator total is computed. The total
            ' therefore still holds the count from Populate for this block's progress events.
            SendResponseToDatabase(journalEntryList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace is saved with the running record count as its text after the first block
            ' and again after each later block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                journalEntryList = New List(Of JournalEntry)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each pass asks the same iterator, by gIteratorID, for the next block.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is advanced before the zero check. A block of 0 ends the loop without
                ' parsing or writing, even if fewer records than the total arrived.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                WalkJournalEntryQueryRs(journalEntryList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each block is written before the next is requested, so only one block is held in
                ' memory at a time.
                SendResponseToDatabase(journalEntryList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block JournalEntry Table. " & ex.Message, gMyName)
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
            glog.LogEntry(gInfo, "Refreshing JournalEntry Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing JournalEntry Table.")
            ' gRecordSent is reset so refresh progress starts at zero for this table.
            gRecordSent = 0
            journalEntryList = New List(Of JournalEntry)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' HandlesDeletedTxnFromQB catches its own errors, so a failure there is logged but
            ' does not stop the refresh of changed records.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If
            ' One refresh request; which time window it covers is decided by
            ' SendRequestToQB_RefreshOperation, and no iterator or chunking is used here.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means the request failed; the refresh reports False without
            ' touching the database.
            If gResponse = "" Then
                glog.LogEntry(gError, "JournalEntry: " & gStatusMessage, gMyName)
                Return False
            End If
            ' As in Populate, "-1" is a hard failure, "0" means changed records to write, and any
            ' other code goes to the message check below.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "JournalEntry: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                ' The raw refresh response is traced before it is parsed.
                TraceRefreshSave(TableNameQB)
                WalkJournalEntryQueryRs(journalEntryList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = journalEntryList.Count
                gRecordSent = 0
                ' Unlike Populate, no connection is opened on this path. SendResponseToDatabase
                ' expects a connection already open when RefreshFromQB is called.
                SendResponseToDatabase(journalEntryList)
                Return True
            End If

            ' No match or an unsupported feature means nothing changed since the last run and is
            ' logged as information. A message with the table-name prefix is logged as it stands.
            ' Anything else is an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "JournalEntry table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "JournalEntry table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing JournalEntry table. " & gStatusMessage, gMyName)
            End If
            ' All outcomes that reach here return False, including the harmless no-changes case,
            ' so False alone does not mean an error.
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing JournalEntry table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the transactions deleted in QuickBooks to the database.
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' QuickBooks is asked for the deleted transactions of this type only.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            ' GetAttributesTxnDeleted sets gStatusCode from the deleted-query response. Anything
            ' but "0" skips both the database deletion and the recording of deletions.
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                ' The deleted transactions are parsed into gTxnDeletedRetList, which both loops
                ' below read.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' IsTxnDeleted is declared once and passed to each DeleteTxnRecordFromDB call.
                    ' It is then read to decide whether the deletion is logged, so its value can
                    ' carry over from one transaction to the next.
                    Dim IsTxnDeleted As Boolean = True
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        ' For each deleted transaction the child lines are removed first, then the
                        ' journalentry row, then the matching row of the shared transaction table.
                        DeleteChildRecordFromDB("journaldebitlineret", _txnDeletedRec.TxnID)
                        DeleteChildRecordFromDB("journalcreditlineret", _txnDeletedRec.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _txnDeletedRec.TxnID, IsTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", _txnDeletedRec.TxnID, IsTxnDeleted)
                        If IsTxnDeleted Then
                            glog.LogEntry(gInfo, CStr(_txnDeletedRec.PrintData), "TxnDeleted")
                        End If
                    Next
                End If
                ' This flag is independent of gDeleteDeletedRecordsFromDatabase. Deleted
                ' transactions can be removed from the table, recorded, both or neither.
                If gSendDeletedRecordsToDatabase Then
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_txnDeletedRec)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB JournalEntry table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete, and then the child rows of each (journaldebitlineret, journalcreditlineret).
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. JournalEntry table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. JournalEntry table.")
            gRecordSent = 0
            ' _requestID starts at 1 and rises by one for every record, whether it succeeded,
            ' failed or matched no operation. Each request therefore carries a distinct id.
            Dim _requestID As Integer = 1
            ' Both lists are rebuilt per run. Every add, update or delete appends a (TxnID, xml)
            ' pair, one for the request and one for the response.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            journalEntryListToUpd = New List(Of JournalEntry)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The read order fixes the processing order: refresh, update, add, then delete. A row
            ' returned by more than one query is listed and processed once per query.
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Child lines are loaded for every record by TxnID before any request is sent, so
            ' BuildXml_AddRq and BuildXml_ModRq see the complete entry with its debit and credit
            ' lines.
            For Each _record As JournalEntry In journalEntryListToUpd
                ' dataReaderObject is shared. Each reader is closed before the next query is
                ' opened, so only one is open at a time.
                dataReaderObject = GetDataRecordsByTableChildName("journaldebitlineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New JournalDebitLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.journalDebitLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                dataReaderObject = GetDataRecordsByTableChildName("journalcreditlineret", _record.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim _line As New JournalCreditLineRet
                        _line.SetDataFromDB(dataReaderObject)
                        _record.journalCreditLineRetList.Add(_line)
                    End While
                    dataReaderObject.Close()
                End If
                ' Cancel is checked after each record's lines are loaded, so a large update can
                ' stop before any request reaches QuickBooks.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            ' The per-operation totals come from the table list entry for gCurrentTableNameDB.
            ' They serve as the totals in RecordEvent while records are processed.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As JournalEntry In journalEntryListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals. RefreshRecords, NewError and the
                    ' database rewrites after add or update read them instead of the record passed
                    ' in.
                    gIDKEYUpdating = _record.TxnID
                    gUserData = _record.UserData
                    ' Operation must be exactly one of these four lowercase words.
                    If _record.Operation = "delete" Then
                        ' Any other Operation value matches none of the four branches, and the
                        ' record is skipped without an error.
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
                    ' The id is advanced in the handler too, so a record that throws still uses up
                    ' its request id, and the next record continues with the next one.
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks JournalEntry table. TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked between records. A request already sent is never interrupted.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved once, after all records, from the request and response
            ' lists built during the loop.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks JournalEntry table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader is stored in the shared dataReaderObject field, the same one UpdateQB uses
        ' for child lines.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New JournalEntry
                ' Each row becomes a JournalEntry with its Operation, TxnID and UserData read by
                ' SetDataFromDB; its lines are added later in UpdateQB.
                _record.SetDataFromDB(dataReaderObject)
                journalEntryListToUpd.Add(_record)
            End While
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempJournalEntry As JournalEntry)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' QuickBooks is queried for the single transaction whose TxnID is in gIDKEYUpdating.
            SendRequestToQB_TxnID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Any severity other than "Error" with a non-empty response counts as success, so a
            ' warning still refreshes the row.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                journalEntryList = New List(Of JournalEntry)
                WalkJournalEntryQueryRs(journalEntryList, gResponse)
                ' UserData is not part of the QuickBooks response. The value read from the
                ' database row is copied onto the fresh record so the rewrite does not clear it.
                journalEntryList.First.UserData = gUserData
                SendResponseToDatabase(journalEntryList)
                ' gOperationResult must be set before SetOperationFieldTxnID, which writes that
                ' value into the row's operation field.
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, journalEntryList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning, and the error entry and NewError record
                ' below follow in every failure case.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "JournalEntry is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database JournalEntry Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. JournalEntry table. TxnID:" & _tempJournalEntry.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempJournalEntry As JournalEntry)
        Try
            ' In trial mode nothing is sent and the row is left as it is, with no error recorded.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' DeleteTxnRecordFromQB builds and sends the delete, leaving gStatusCode, gResponse
            ' and any gResponseQBError for the checks below.
            DeleteTxnRecordFromQB(_tempJournalEntry.TxnID, TableNameQB)
            ' The request and response are recorded before the status check, so failed deletes are
            ' traced too. The response entry is gResponse followed by gResponseQBError.
            gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                ' gRecordDeleted is a global counter not reset in this class, and RecordEvent
                ' reports it against the delete total read in UpdateQB.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempJournalEntry.TxnID, gMyName)
                ' Without gRefreshDatabase the rows stay in the database after the record is
                ' deleted in QuickBooks, and only a warning is logged.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempJournalEntry.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempJournalEntry.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: JournalEntry. Record: " & _tempJournalEntry.TxnID & ". " & gStatusMessage, gMyName)
                ' On a failed delete the operation field is set to "Error" only when
                ' gSetOperationFieldToResult is on. Otherwise the row keeps its delete mark.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. JournalEntry table. TxnID:" & _tempJournalEntry.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row, its child rows.
    Private Sub DeleteRecordRows(_TxnID As String)
        ' The parent row goes first, then each child table, all matched by the same TxnID.
        DeleteTxnRecordFromDB(TableNameDB, _TxnID)
        DeleteChildRecordFromDB("journaldebitlineret", _TxnID)
        DeleteChildRecordFromDB("journalcreditlineret", _TxnID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new TxnID.
    Private Sub AddRecords(_tempJournalEntry As JournalEntry, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns an empty string when the row can be sent and an error
            ' text otherwise. The text then goes to the log, the response list and NewError.
            Dim _checkBeforeSend As String = _tempJournalEntry.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' Header, body and footer are built into gXmlBuilder in this order. NewSendRequest
                ' sends whatever the builder holds at that point.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' BuildXml_AddRq appends the entry to the request and, like the pre-check, returns
                ' an empty string on success or an error text.
                _checkBeforeSend = _tempJournalEntry.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, _checkBeforeSend))
                    ' A build error always marks the row "Error", regardless of
                    ' gSetOperationFieldToResult, unlike a failed pre-check further down.
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built request and returns the response text, which
                ' GetAttributesFromAddRs then reads for status and any QuickBooks error.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult becomes "Error" when QuickBooks reported an error text, and
                ' otherwise the status severity, such as "Info" or "Warning".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gResponse))
                ' Success needs a non-"Error" severity and a non-empty response. A warning still
                ' counts as added.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's TxnID is replaced by the record of the add response
                        DeleteRecordRows(_tempJournalEntry.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        journalEntryList = New List(Of JournalEntry)
                        ' True makes the parser read JournalEntryAddRs. The returned record
                        ' carries the TxnID and EditSequence that QuickBooks assigned.
                        WalkJournalEntryQueryRs(journalEntryList, gResponse, True)
                        journalEntryList.First.UserData = gUserData
                        SendResponseToDatabase(journalEntryList)
                        gOperationResult = "Added"
                        ' The operation field is set on the row with the TxnID from the response,
                        ' because the row under the old TxnID no longer exists.
                        SetOperationFieldTxnID(TableNameDB, journalEntryList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        ' Without a database refresh the row still has its original TxnID, so that
                        ' id is used to mark it "Added".
                        SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: JournalEntry. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    ' A rejected add always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                ' The pre-check message is stored as the response for this TxnID, since no request
                ' was sent.
                gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "JournalEntry table. TxnID: " & _tempJournalEntry.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. JournalEntry table. TxnID:" & _tempJournalEntry.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempJournalEntry As JournalEntry, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The pre-check runs once. A failure skips the send entirely, and a success enters the
            ' send-and-retry loop.
            Dim _checkBeforeSend As String = _tempJournalEntry.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The request is rebuilt on every pass, so a retry carries the EditSequence taken
                ' from the previous response.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempJournalEntry.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Any code other than 3200 leaves the loop, whether it is success or another
                    ' error. The loop repeats for as long as QuickBooks answers 3200.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of JournalEntry)
                    ' The second flag makes the parser read JournalEntryModRs, and the first
                    ' parsed record's EditSequence replaces the stale one on the record being
                    ' sent.
                    WalkJournalEntryQueryRs(_modRs, gResponse, False, True)
                    _tempJournalEntry.EditSequence = _modRs.First.EditSequence
                Loop
                ' As in AddRecords, gOperationResult starts as "Error" or the severity. On success
                ' it is overwritten with "Updated" a few lines below.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the branch, so whichever branch calls
                    ' SetOperationFieldTxnID writes "Updated". With neither flag set the field is
                    ' left unchanged.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        journalEntryList = New List(Of JournalEntry)
                        ' The record parsed from the modify response, with its new EditSequence,
                        ' replaces the database row. Its lines are replaced as well when sub-table
                        ' populate is on.
                        WalkJournalEntryQueryRs(journalEntryList, gResponse, False, True)
                        journalEntryList.First.UserData = gUserData
                        SendResponseToDatabase(journalEntryList)
                        SetOperationFieldTxnID(TableNameDB, journalEntryList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: JournalEntry. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    ' A rejected modify always marks the row "Error". Only the pre-check failure
                    ' below depends on gSetOperationFieldToResult.
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempJournalEntry.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "JournalEntry table. TxnID: " & _tempJournalEntry.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempJournalEntry.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. JournalEntry table. TxnID:" & _tempJournalEntry.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its child rows (replaced as a whole when sub-tables are populated).
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_journalEntryList As List(Of JournalEntry))
        ' Parent rows are written in one pass and child rows in a second pass. A cancel during the
        ' first pass leaves no child rows written for this list.
        For Each _record As JournalEntry In _journalEntryList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent counts every attempt, including records whose write then fails.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: JournalEntry")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The fourth argument is True when user data is supported, gAppendData is empty,
                ' or the table already had rows. For a freshly emptied table with "del" it is
                ' False. A True result from WriteRow is counted as an update, False as an insert.
                If WriteRow(TableNameDB, "TxnID", JournalEntryColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. JournalEntry TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        ' Child tables are touched only when sub-table populate is on. Otherwise the line rows are
        ' neither deleted nor written.
        If gSupportSubTablesPopulate Then
            For Each _record As JournalEntry In _journalEntryList
                Try
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Existing debit lines for this TxnID are deleted before writing, even when
                    ' the new list is empty. Lines removed in QuickBooks therefore do not remain
                    ' in the database.
                    DeleteChildRecordFromDB("journaldebitlineret", _record.TxnID)
                    If _record.journalDebitLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("JournalDebitLine")
                        RaiseEvent StatusEvent("Sending to database: JournalDebitLine")
                        ' The counter is local to each record, matching the per-record total in
                        ' ChildRecordEvent.
                        Dim _count0 As Integer = 0
                        For Each _line As JournalDebitLineRet In _record.journalDebitLineRetList
                            _count0 += 1
                            RaiseEvent ChildRecordEvent(_count0, _record.journalDebitLineRetList.Count)
                            ' Lines are written with no key column and False, after the delete
                            ' above cleared any earlier lines for the parent.
                            WriteRow("journaldebitlineret", "", JournalDebitLineRetColumns(_line), False)
                        Next
                        ' The empty name marks the end of this child table for the front end.
                        RaiseEvent ChildTableEvent("")
                    End If
                    ' Credit lines follow the same delete-then-write rule, so a record's two line
                    ' tables are always replaced together.
                    DeleteChildRecordFromDB("journalcreditlineret", _record.TxnID)
                    If _record.journalCreditLineRetList.Count > 0 Then
                        RaiseEvent ChildTableEvent("JournalCreditLine")
                        RaiseEvent StatusEvent("Sending to database: JournalCreditLine")
                        Dim _count1 As Integer = 0
                        For Each _line As JournalCreditLineRet In _record.journalCreditLineRetList
                            _count1 += 1
                            RaiseEvent ChildRecordEvent(_count1, _record.journalCreditLineRetList.Count)
                            WriteRow("journalcreditlineret", "", JournalCreditLineRetColumns(_line), False)
                        Next
                        RaiseEvent ChildTableEvent("")
                    End If
                Catch ex As Exception
                    ' A failure on one record's lines is logged and the loop moves on, so the
                    ' other records' lines are still written.
                    glog.LogEntry(gError, "Error Populating database child tables. JournalEntry TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
                End Try
            Next
        End If
    End Sub

    'Columns of the journalentry table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function JournalEntryColumns(_row As JournalEntry) As List(Of String())
        ' TxnID comes first and is the column WriteRow matches on. LSData is computed from
        ' TimeCreated and TimeModified by LSDataValue rather than read from the record.
        Return New List(Of String()) From {
            New String() {"TxnID", "t", _row.TxnID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"TxnNumber", "i", _row.TxnNumber},
            New String() {"TxnDate", "d", _row.TxnDate},
            New String() {"RefNumber", "t", _row.RefNumber},
            New String() {"Memo", "t", _row.Memo},
            New String() {"IsAdjustment", "b", _row.IsAdjustment},
            New String() {"IsHomeCurrencyAdjustment", "b", _row.IsHomeCurrencyAdjustment},
            New String() {"IsAmountsEnteredInHomeCurrency", "b", _row.IsAmountsEnteredInHomeCurrency},
            New String() {"CurrencyRef_ListID", "t", _row.CurrencyRef_ListID},
            New String() {"CurrencyRef_FullName", "t", _row.CurrencyRef_FullName},
            New String() {"ExchangeRate", "n", _row.ExchangeRate},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function

    'Columns of the journaldebitlineret table for one line.
    Private Function JournalDebitLineRetColumns(_row As JournalDebitLineRet) As List(Of String())
        ' PARENT_IDKEY holds the parent's TxnID, set while parsing, and is how
        ' DeleteChildRecordFromDB and UpdateQB find a record's lines.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"Amount", "n", _row.Amount},
            New String() {"Memo", "t", _row.Memo},
            New String() {"EntityRef_ListID", "t", _row.EntityRef_ListID},
            New String() {"EntityRef_FullName", "t", _row.EntityRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"ItemSalesTaxRef_ListID", "t", _row.ItemSalesTaxRef_ListID},
            New String() {"ItemSalesTaxRef_FullName", "t", _row.ItemSalesTaxRef_FullName},
            New String() {"BillableStatus", "t", _row.BillableStatus},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY}}
    End Function

    'Columns of the journalcreditlineret table for one line.
    Private Function JournalCreditLineRetColumns(_row As JournalCreditLineRet) As List(Of String())
        ' Credit lines carry IsAdjustment after Memo, which debit lines do not. Apart from that,
        ' the two column lists match.
        Return New List(Of String()) From {
            New String() {"TxnLineID", "t", _row.TxnLineID},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"Amount", "n", _row.Amount},
            New String() {"Memo", "t", _row.Memo},
            New String() {"IsAdjustment", "b", _row.IsAdjustment},
            New String() {"EntityRef_ListID", "t", _row.EntityRef_ListID},
            New String() {"EntityRef_FullName", "t", _row.EntityRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"ItemSalesTaxRef_ListID", "t", _row.ItemSalesTaxRef_ListID},
            New String() {"ItemSalesTaxRef_FullName", "t", _row.ItemSalesTaxRef_FullName},
            New String() {"BillableStatus", "t", _row.BillableStatus},
            New String() {"PARENT_IDKEY", "t", _row.PARENT_IDKEY}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the JournalEntryQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _journalEntryList.
    Private Sub WalkJournalEntryQueryRs(_journalEntryList As List(Of JournalEntry), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' Cancel is checked before loading, so no parsing work is done after a cancel.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or entities
            ' referenced by the response.
            xmldoc.XmlResolver = Nothing
            ' An explicit response takes priority. An empty string falls back to gResponse, so
            ' passing "" and omitting the argument behave the same.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' If both flags are passed, the AddRs tag wins. With neither flag the query response
            ' tag is used.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("JournalEntryAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("JournalEntryModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("JournalEntryQueryRs")
            End If
            If nodelist.Count > 0 Then
                ' Only the first matching response element is used. It is also kept in the shared
                ' gResponseNode.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative status skips parsing. A non-numeric or empty gStatusCode makes
                    ' Convert throw, which the handler below logs.
                    Exit Sub
                End If
                ' The XPath starts with //, so it finds every JournalEntryRet in the whole
                ' document, not only those inside gResponseNode.
                Dim ListJournalEntryRet As XmlNodeList = gResponseNode.SelectNodes("//JournalEntryRet")
                For rCtr As Integer = 0 To ListJournalEntryRet.Count - 1
                    If gCancel Then Exit Sub
                    ' Each Ret is parsed on its own. WalkJournalEntryRet catches its own errors,
                    ' so one bad entry does not stop the rest.
                    WalkJournalEntryRet(ListJournalEntryRet.Item(rCtr), _journalEntryList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing JournalEntry Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkJournalEntryQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one JournalEntryRet into a JournalEntry with its lines and adds it to the list. A missing element leaves its field "".
    Private Sub WalkJournalEntryRet(ByVal JournalEntryRet As XmlNode, _journalEntryList As List(Of JournalEntry))
        Try
            If gCancel Then Exit Sub
            ' A Nothing node adds nothing to the list.
            If JournalEntryRet Is Nothing Then Exit Sub
            Dim _record As New JournalEntry
            With _record
                ' Each field is copied only when its element exists, and text is copied as it
                ' stands. Only TimeCreated, TimeModified and TxnDate pass through
                ' DateTimeFromQBToDB.
                If JournalEntryRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = JournalEntryRet.SelectSingleNode("./TxnID").InnerText
                If JournalEntryRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(JournalEntryRet.SelectSingleNode("./TimeCreated").InnerText)
                If JournalEntryRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(JournalEntryRet.SelectSingleNode("./TimeModified").InnerText)
                If JournalEntryRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = JournalEntryRet.SelectSingleNode("./EditSequence").InnerText
                ' TxnNumber, IsAdjustment and ExchangeRate are kept as the raw element text. Their
                ' kinds i, b and n apply only when the row is written.
                If JournalEntryRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = JournalEntryRet.SelectSingleNode("./TxnNumber").InnerText
                If JournalEntryRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(JournalEntryRet.SelectSingleNode("./TxnDate").InnerText)
                If JournalEntryRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = JournalEntryRet.SelectSingleNode("./RefNumber").InnerText
                If JournalEntryRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = JournalEntryRet.SelectSingleNode("./Memo").InnerText
                If JournalEntryRet.SelectSingleNode("./IsAdjustment") IsNot Nothing Then .IsAdjustment = JournalEntryRet.SelectSingleNode("./IsAdjustment").InnerText
                If JournalEntryRet.SelectSingleNode("./IsHomeCurrencyAdjustment") IsNot Nothing Then .IsHomeCurrencyAdjustment = JournalEntryRet.SelectSingleNode("./IsHomeCurrencyAdjustment").InnerText
                If JournalEntryRet.SelectSingleNode("./IsAmountsEnteredInHomeCurrency") IsNot Nothing Then .IsAmountsEnteredInHomeCurrency = JournalEntryRet.SelectSingleNode("./IsAmountsEnteredInHomeCurrency").InnerText
                ' Nested references are flattened into _ListID and _FullName fields, and either
                ' part may be present without the other.
                If JournalEntryRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = JournalEntryRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                If JournalEntryRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = JournalEntryRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                If JournalEntryRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = JournalEntryRet.SelectSingleNode("./ExchangeRate").InnerText
                If JournalEntryRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = JournalEntryRet.SelectSingleNode("./ExternalGUID").InnerText
            End With
            ' The relative XPath takes only the direct JournalDebitLine children of this entry,
            ' never the lines of another entry.
            Dim _nodes0 As XmlNodeList = JournalEntryRet.SelectNodes("./JournalDebitLine")
            For _i0 As Integer = 0 To _nodes0.Count - 1
                Dim _line0 As New JournalDebitLineRet
                Dim _node0 As XmlNode = _nodes0.Item(_i0)
                With _line0
                    If _node0.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node0.SelectSingleNode("./TxnLineID").InnerText
                    If _node0.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node0.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node0.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node0.SelectSingleNode("./AccountRef/FullName").InnerText
                    If _node0.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node0.SelectSingleNode("./Amount").InnerText
                    If _node0.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = _node0.SelectSingleNode("./Memo").InnerText
                    If _node0.SelectSingleNode("./EntityRef/ListID") IsNot Nothing Then .EntityRef_ListID = _node0.SelectSingleNode("./EntityRef/ListID").InnerText
                    If _node0.SelectSingleNode("./EntityRef/FullName") IsNot Nothing Then .EntityRef_FullName = _node0.SelectSingleNode("./EntityRef/FullName").InnerText
                    If _node0.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _node0.SelectSingleNode("./ClassRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _node0.SelectSingleNode("./ClassRef/FullName").InnerText
                    If _node0.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = _node0.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If _node0.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = _node0.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                    If _node0.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = _node0.SelectSingleNode("./BillableStatus").InnerText
                End With
                ' PARENT_IDKEY is filled from the TxnID parsed above. An entry without a TxnID
                ' element gives its lines the record's default TxnID.
                _line0.PARENT_IDKEY = _record.TxnID
                _record.journalDebitLineRetList.Add(_line0)
            Next
            ' Credit lines are parsed after debit lines and kept in a separate list, matching the
            ' separate journalcreditlineret table.
            Dim _nodes1 As XmlNodeList = JournalEntryRet.SelectNodes("./JournalCreditLine")
            For _i1 As Integer = 0 To _nodes1.Count - 1
                Dim _line1 As New JournalCreditLineRet
                Dim _node1 As XmlNode = _nodes1.Item(_i1)
                With _line1
                    If _node1.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = _node1.SelectSingleNode("./TxnLineID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = _node1.SelectSingleNode("./AccountRef/ListID").InnerText
                    If _node1.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = _node1.SelectSingleNode("./AccountRef/FullName").InnerText
                    If _node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = _node1.SelectSingleNode("./Amount").InnerText
                    If _node1.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = _node1.SelectSingleNode("./Memo").InnerText
                    ' IsAdjustment is read on credit lines only, matching
                    ' JournalCreditLineRetColumns.
                    If _node1.SelectSingleNode("./IsAdjustment") IsNot Nothing Then .IsAdjustment = _node1.SelectSingleNode("./IsAdjustment").InnerText
                    If _node1.SelectSingleNode("./EntityRef/ListID") IsNot Nothing Then .EntityRef_ListID = _node1.SelectSingleNode("./EntityRef/ListID").InnerText
                    If _node1.SelectSingleNode("./EntityRef/FullName") IsNot Nothing Then .EntityRef_FullName = _node1.SelectSingleNode("./EntityRef/FullName").InnerText
                    If _node1.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = _node1.SelectSingleNode("./ClassRef/ListID").InnerText
                    If _node1.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = _node1.SelectSingleNode("./ClassRef/FullName").InnerText
                    If _node1.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = _node1.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If _node1.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = _node1.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                    If _node1.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = _node1.SelectSingleNode("./BillableStatus").InnerText
                End With
                _line1.PARENT_IDKEY = _record.TxnID
                _record.journalCreditLineRetList.Add(_line1)
            Next
            ' The record is added only after all its lines parse. An exception anywhere above
            ' drops the whole entry and logs the message.
            _journalEntryList.Add(_record)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkJournalEntryRet", ex.Message)
        End Try
    End Sub

End Class
