Imports System.Data.OleDb
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Imports System.Threading
Imports IxlaTra

''' <summary>
''' Keeps TransferInventory transactions in step between QuickBooks and the transferinventory table,
''' with lines in transferinventorylineret. All request, response and counter state lives in shared
''' globals, so only one operation of this class can run at a time.
''' </summary>
Public Class TransferInventories
    'list of TransferInventory records
    Public transferInventoryList As New List(Of TransferInventory)
    'list of TransferInventorys records to Addd OP
    Public transferInventoryListToUpd As New List(Of TransferInventory)

    'These variables should only be change with because they are constants
    Public Const TableNameQB As String = "TransferInventory"
    ''' <summary>
    ''' TableNameDB matches the lower-case table name written literally in the SQL strings below.
    ''' </summary>
    Public Const TableNameDB As String = "transferinventory"
    ''' <summary>
    ''' EnumTableName is passed with TableNameQB to the QuickBooks request builders.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.TransferInventory
    ''' <summary>
    ''' The five operation flags are Const values fixed at True, so they cannot be switched per run,
    ''' and any code that tests them sees insert, update, delete, full populate and refresh all
    ''' enabled for this table.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    'Counts the total amount of records
    Private mRecordCount As Integer = 0

    ' Events to communicate with the application GUI front-end
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' RecordEvent and ChildRecordEvent carry a running count and the total it is measured against.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent is raised when gCancel is seen, just before returning False or exiting.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Raised with the line table's name just before a transfer's stored lines are replaced and its
    ''' new lines inserted, so a front end can show which child table is being written.
    ''' </summary>
    Public Event ChildTableEvent(_TableName As String)
    ''' <summary>
    ''' The count restarts at 1 for every transfer, while the total is the line count summed over
    ''' the whole batch. For a batch whose two transfers have 3 and 2 lines and whose parent rows
    ''' were both written, the events carry 1/5, 2/5, 3/5 and then 1/5, 2/5.
    ''' </summary>
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)

    'Manages the thread of the Querying the records from QuickBooks in multi thread
    Private mResponseQueue As New Queue(Of String)
    'Manages the thread of the parsing of the response from QuickBooks in multi thread
    Private mTransferInventoryParsedQueue As New Queue(Of List(Of TransferInventory))
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        '--------------------------------------------------------------------------------------------------------------
        ' Populate the TransferInventory table
        '--------------------------------------------------------------------------------------------------------------
        Try

            ' Entry point for a full load. The path is chosen in this order. Date chunks are used
            ' when NumberOfDayInChunk is above 0, and no record count is asked for. Paged loading
            ' is used when the count exceeds AmountRecordsPerQuery, threaded when
            ' gPopulateMultiThreading is set. Otherwise everything comes from a single request.
            ' Returns False on cancel, a failed request or an exception; an empty or unsupported
            ' table counts as success.
            glog.LogEntry(gInfo, "Populating TransferInventory Table.", gMyName)

            ' The log entry and the status event come first. Nothing has been sent to QuickBooks
            ' or the database at this point, so a cancel seen just below leaves everything as it
            ' was.
            RaiseEvent StatusEvent("Populating TransferInventory Table.")
            ' gRecordSent is zeroed at the start of each load. The date-chunk loader and the
            ' single-thread block loader zero it again themselves, so they start from zero however
            ' they are reached.
            gRecordSent = 0
            ' A new list is made so that records parsed by an earlier call on this instance are
            ' not written a second time.
            transferInventoryList = New List(Of TransferInventory)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancel is checked between each step that talks to QuickBooks or the database. Each
            ' check raises CancelEvent before returning False, so the front end learns that the
            ' stop came from a cancel and not from an error.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' This is checked before the record count, so a date-chunk load never runs the count
            ' query.
            If gTask.NumberOfDayInChunk > 0 Then
                ' The chunked loader's result is returned as it is. None of the record-count logic
                ' or status-message handling below applies to a date-chunk load.
                Return PopulateBlockDateInChunk()
            End If
            ' The count request leaves its answer in gRetCount as text. The branches below read it
            ' before any record is requested.
            GetRecordCount(TableNameQB, EnumTableName)
            ' gRetCount is a string. "0" skips straight to the status message checks at the end. A
            ' count that does not parse as an integer falls through to the single-request path, as
            ' does one at or below AmountRecordsPerQuery.
            If gRetCount <> "0" Then
                ' On success TryParse stores the count in gtotalRecord, which is the total the
                ' block loaders and the progress events start from. On failure TryParse sets
                ' gtotalRecord to 0, and the single-request path below is taken.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    ' For example, with AmountRecordsPerQuery at 500, a count of 1,200 goes to a
                    ' paged loader. A count of exactly 500 is not greater, so it stays on the
                    ' single-request path below.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            ' The threaded loader copies gtotalRecord into its own countdown
                            ' before its reader thread replaces the global with the iterator's
                            ' total.
                            Return PopulateBlockMultiThreat()
                        Else
                            ' The single-thread paged loader writes each page before it asks for
                            ' the next, and its result is returned unchanged.
                            Return PopulateBlock()
                        End If
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Send request and get response from QuickBooks
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response means the request itself failed, and gStatusMessage holds the
                ' reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName)
                    ' Returning here skips the trace, the parse and the table reset, so the
                    ' database is left exactly as it was before the call.
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' Status -1 is an error and 0 means records came back. Any other code falls
                ' through to the message checks at the end.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName)
                    ' Status -1 returns before the table reset further down, so the rows already
                    ' in the table stay.
                    Return False
                End If

                ' Status 0 is the only code that leads to any write on this path. Every other code
                ' falls through to the message checks after this block.
                If gStatusCode = "0" Then
                    ' The trace is saved before parsing, so it is kept even if the parse that
                    ' follows fails and is only logged.
                    TracePopulateSave(TableNameQB)

                    ' With no explicit response the parser reads gResponse. That global still
                    ' holds this request's reply because nothing else has been sent since.
                    WalkTransferInventoryQueryRs(transferInventoryList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' A cancel here comes after parsing but before the table reset, so the
                        ' table is left untouched.
                        Return False
                    End If


                    ' With append mode "del" and gTableHasRecords False, the table is rebuilt when
                    ' gCreateTablesFromScratch is set and emptied otherwise. This runs only after
                    ' QuickBooks returned status 0, so a failed query leaves existing rows
                    ' untouched.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        ' In delete mode without rebuilding, DeleteRecordFromDB removes the rows
                        ' and the table itself is kept. The writers below then fill it again from
                        ' this response.
                        DeleteRecordFromDB(TableNameDB)
                    End If

                    'Open a connection to the database
                    If OpenDatabaseConnection() = False Then
                        ' Without a connection nothing is written. CancelEvent is raised here as
                        ' well, so the front end reacts to a missing connection as it would to a
                        ' cancel.
                        glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The progress total is reset to the number of records parsed from this
                    ' response, so RecordEvent counts against what will actually be written.
                    gtotalRecord = transferInventoryList.Count
                    gRecordSent = 0

                    'Fill the DB
                    SendResponseToDatabase(transferInventoryList)

                    ' True is returned once the writer has run, whatever it logged.
                    ' SendResponseToDatabase catches its own errors and gives nothing back, so
                    ' failed rows show up only in the log and the error list.
                    Return True
                End If
            End If

            ' These two messages mean there is nothing to load, or the table is not available in
            ' this QuickBooks file. Both count as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "TransferInventory is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate TransferInventory Table. " & gStatusMessage, gMyName)
            End If

            ' Any other message is logged only as a warning, and the load still reports success.
            Return True
        Catch ex As Exception
            ' The exception text goes both to the log and to NewError under this table's name. The
            ' caller sees only False.
            glog.LogEntry(gError, "Error Populating TransferInventory  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    'PopulateBlockDateInChunk    Blocks and Sends records by date ranges from QuickBooks to Database
    '----------------------------------------------------------------------------------------------------
    Private Function PopulateBlockDateInChunk() As Boolean
        ' Loads by date windows of NumberOfDayInChunk days, one request per window, and writes
        ' each window before requesting the next. The table is cleared or recreated before the
        ' first request, so a failure later leaves only the windows already written.
        Try
            ' gRecordSent is zeroed here too, so this loader starts its count from zero even
            ' though Populate hands over to it before its own record count runs.
            gRecordSent = 0
            mRecordCount = 0
            transferInventoryList = New List(Of TransferInventory)
            '-----------------------------------------------------------------------------------------------------------------
            'Send Request And Get Response Xml From QuickBooks
            '-----------------------------------------------------------------------------------------------------------------
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Unlike Populate's single-request path, which resets the table only after a status-0
            ' reply, this reset runs before QuickBooks has answered at all.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If

            'Open a connection to the database
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName)
                ' This path also records the missing connection through NewError, so it reaches
                ' the error list as well as the log.
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating TransferInventory Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            ' FromDate is recomputed at the top of every window, so its empty starting value is
            ' never sent.
            Dim FromDate As String = ""

            ' Populate comes here only when NumberOfDayInChunk is above 0, so each window adds at
            ' least one day to its start.
            Dim BlockDateInChunk As Long = gTask.NumberOfDayInChunk
            ' The macro decides whether the task's own FromDate and ToDate are used or a range is
            ' worked out from the macro.
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            ' from_date moves forward window by window. to_date stays fixed as the end of the
            ' whole load.
            Dim from_date As String = gTask.FromDate
            Dim to_date As String = gTask.ToDate

            ' Today and Custom use the task's FromDate and ToDate as given. Any other macro is
            ' turned into a from/to range first.
            If DateMacro <> qbReportDateMacro.Today And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, from_date, to_date)
            End If

            ' The loop has no counter. It stops through Exit While once a window reaches to_date,
            ' or returns on a cancel, on status -1, or on an exception such as a date that
            ' DateTime.Parse cannot read.
            While True
                ' Each window gets its own list, so a window's records are written once and then
                ' dropped before the next request.
                transferInventoryList = New List(Of TransferInventory)
                ' gResponse is cleared so this window does not reuse the previous window's XML if
                ' its request leaves no response.
                gResponse = ""

                ' Despite its name, FromDate is the end of the window: from_date plus
                ' BlockDateInChunk days. With 30 days per chunk, the first window covers day 0
                ' through day 30.
                FromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockDateInChunk, DateTime.Parse(from_date)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    ' A cancel between windows keeps every window already written. Only the
                    ' windows still to come are skipped.
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Send Request And Get Response Xml From QuickBooks
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, from_date, FromDate, to_date)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' Status is read fresh for each window from that window's reply, so one window's
                ' outcome does not carry over to the next.
                GetAttributes(TableNameQB)
                ' Status -1 stops the whole load and returns False, and windows already written
                ' stay. Any other non-zero code writes nothing for this window and moves on to the
                ' next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName)
                    Return False
                End If

                If gStatusCode = "0" Then
                    ' The trace is saved once per window, before that window's records are parsed.
                    TracePopulateSave(TableNameQB)

                    ' The reply is read from gResponse, which was cleared at the top of this pass
                    ' and then filled by this window's request.
                    WalkTransferInventoryQueryRs(transferInventoryList)

                    If transferInventoryList.Count > 0 Then
                        ' This mode has no overall count, so the progress total is the number of
                        ' rows written so far.
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    End If
                    ' An empty list still reaches the writer, which then writes nothing for this
                    ' window.
                    SendResponseToDatabase(transferInventoryList)
                End If

                ' The loop stops once a window's end reaches to_date. The last window is sent in
                ' full, so its end can fall after to_date.
                If DateTime.Parse(FromDate) >= DateTime.Parse(to_date) Then
                    ' The check runs after the write. That means at least one window is requested,
                    ' even when from_date already lies on or after to_date.
                    Exit While
                End If

                ' The next window starts the day after this one ended, so windows never overlap.
                ' With 30 days per chunk they run 0-30, 31-61, 62-92 and so on.
                from_date = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(FromDate)).ToString)
            End While

            ' Reaching here means every window was requested. Write errors for single records
            ' inside a window were logged and do not change this result.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkTransferInventory  Table. " & ex.Message, gMyName)
            ' DateTime.Parse on from_date, FromDate or to_date is one source of the exceptions
            ' caught here. Windows written before the exception stay in the table.
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlockMultiThreat    In order to avoid memory out of range exception
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlockMultiThreat()
        Dim RecordsRemaining As String = ""
        ' The countdown is copied from gtotalRecord, which Populate set from GetRecordCount. This
        ' happens before the reader thread starts and overwrites gtotalRecord with the iterator's
        ' own total, so later changes do not move this countdown.
        Dim TotalRecordCount As Integer = gtotalRecord
        Try
            ' New queues mean that nothing left over from an earlier run on this instance can be
            ' dequeued. Both exist before the reader thread is started.
            mResponseQueue = New Queue(Of String)
            mTransferInventoryParsedQueue = New Queue(Of List(Of TransferInventory))
            ' mRecordCount is reset here and then advanced only by the reader thread.
            mRecordCount = 0
            transferInventoryList = New List(Of TransferInventory)
            Dim thQueryQBRecords As Thread

            '-----------------------------------------------------------------------------------------------------------------
            'Send Request And Get Response Xml From QuickBooks
            '-----------------------------------------------------------------------------------------------------------------
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The table is reset before the reader thread starts. Because of that, no page is ever
            ' written into a table that is emptied afterwards.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If


            ' GetRecordsFromQb runs on its own thread. It pages through QuickBooks and pushes one
            ' parsed list per page onto mTransferInventoryParsedQueue, while this thread writes
            ' those lists to the database. The thread starts before the database connection is
            ' opened, so reading from QuickBooks and connecting overlap.
            thQueryQBRecords = New Thread(AddressOf GetRecordsFromQb)
            ' Start returns at once. From here on the reader thread and this method run side by
            ' side and share the parsed queue.
            thQueryQBRecords.Start()

            'Open a connection to the database
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop polls the parsed queue without waiting. It ends when the reader thread
            ' has ended and the queue is empty, whatever the countdown says, or when gCancel
            ' is set.
            Do
                If gCancel Then
                    ' Abort raises a ThreadAbortException in the reader thread. GetRecordsFromQb
                    ' recognises it by its message and exits without logging.
                    thQueryQBRecords.Abort()
                    ' No Join follows the abort, so the method returns without waiting for the
                    ' reader thread to end.
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The reader thread's liveness is read before the queue count. A last page queued
                ' just before the thread ends is therefore still found: the queue is no longer
                ' empty when it is checked.
                If Not thQueryQBRecords.IsAlive AndAlso mTransferInventoryParsedQueue.Count = 0 Then Exit Do
                If mTransferInventoryParsedQueue.Count = 0 Then
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    thQueryQBRecords.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Fill the DB
                TotalRecordCount = TotalRecordCount - gTask.AmountRecordsPerQuery
                ' Dequeue runs under the same lock that the reader thread holds while enqueueing,
                ' so the two threads never change the queue at the same moment.
                SyncLock mTransferInventoryParsedQueue
                    transferInventoryList = mTransferInventoryParsedQueue.Dequeue
                End SyncLock
                ' All database writes happen on this thread, through the connection opened above.
                ' The reader thread only requests and parses.
                SendResponseToDatabase(transferInventoryList)

                transferInventoryList = New List(Of TransferInventory)
                ' This second exit test can end the loop straight after a write, instead of
                ' waiting for the check at the top of the next pass.
                If TotalRecordCount <= 0 AndAlso Not thQueryQBRecords.IsAlive AndAlso mTransferInventoryParsedQueue.Count = 0 Then
                    Exit Do
                End If
            Loop

            ' True is returned once the queue is drained. This includes the case where the reader
            ' thread stopped early on an error it logged itself.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat TransferInventory  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' This loader also saves an error trace for the table, which the other loaders' catch
            ' blocks do not do.
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'GetRecordsFromQb    Thread To Get Records
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub GetRecordsFromQb()
        ' This is the producer for PopulateBlockMultiThreat. The first call opens a QuickBooks
        ' iterator, and later calls continue it with gIteratorID until mRecordCount reaches the
        ' total. Each page is parsed here and queued as its own list. This thread raises no
        ' CancelEvent; the consuming thread does that.
        Dim _TransferInventoryList As New List(Of TransferInventory)
        Try
            '-----------------------------------------------------------------------------
            'Get Record Data Start in multi threat
            '-----------------------------------------------------------------------------
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            ' gResponse is read straight after the request because it is a shared global that the
            ' next request overwrites. gRetCount is the count in this page and
            ' gIteratorRemainingCount the count still waiting. For example, 1,000 returned with
            ' 1,450 remaining gives a total of 2,450.
            mResponseQueue.Enqueue(gResponse)
            'get the total number of records and quits if any error is encountered
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'variables to control the request
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek before Dequeue lets the trace save the same response text that is parsed next.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            ' Passing the dequeued text makes the parse use exactly the response queued above, not
            ' whatever the shared gResponse holds.
            WalkTransferInventoryQueryRs(_TransferInventoryList, mResponseQueue.Dequeue)

            SyncLock mTransferInventoryParsedQueue
                mTransferInventoryParsedQueue.Enqueue(_TransferInventoryList)
            End SyncLock

            ' A new list is made for the next page, because the list just queued now belongs to
            ' the consumer thread.
            _TransferInventoryList = New List(Of TransferInventory)


            ' This event is raised on the reader thread, so its handlers run there and not on the
            ' thread that called Populate.
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel after the first page stops further requests. The page already queued is
            ' left for the consumer.
            If gCancel Then
                Exit Sub
            End If
            ' mRecordCount and gtotalRecord are both set only by this thread. The consumer's
            ' countdown does not affect this condition.
            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    ' Cancel is checked before each further request. After a cancel, at most the
                    ' request already in progress completes.
                    Exit Sub
                End If
                ' New requests wait in 100 ms steps while more than 10 raw responses are queued.
                Do While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                '-----------------------------------------------------------------------------
                'Get Record Data Start in multi thread
                '-----------------------------------------------------------------------------
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                ' mResponseQueue is used only on this thread once the consumer has created it, so
                ' it is not locked.
                mResponseQueue.Enqueue(gResponse)

                _TransferInventoryList = New List(Of TransferInventory)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                ' As for the first page, Peek and then Dequeue are applied to the same entry, so
                ' the trace and the parse see the same text.
                WalkTransferInventoryQueryRs(_TransferInventoryList, mResponseQueue.Dequeue)

                'Add every response to the queue
                SyncLock mTransferInventoryParsedQueue
                    mTransferInventoryParsedQueue.Enqueue(_TransferInventoryList)
                End SyncLock
                ' The count moves by the page size QuickBooks reports, not by the number of
                ' records parsed. The loop therefore ends on the iterator's own numbers, or on a
                ' page that comes back empty.
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty page ends the loop even when the iterator's totals say records remain,
                ' so an iterator that stops returning records also ends this thread.
                If Integer.Parse(gRetCount) = 0 Then Exit Do
            Loop

        Catch ex As Exception
            ' An abort from the consumer and a cancel both end the thread quietly. Any other error
            ' is logged and the thread stops; pages already queued stay for the consumer.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                ' Leaving quietly keeps any pages already queued. The consumer goes on writing
                ' them until the queue is empty and the thread is no longer alive.
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb TransferInventory  Table. " & ex.Message, gMyName)
            ' NewError records the failure under this table's name. The consumer, seeing the
            ' thread end, finishes with whatever was queued and still returns True.
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Blocks and Sends records by chunks from QuickBooks to Database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        ' This is a paged load on one thread. Each page is written to the database before the next
        ' is requested, so only one page is held in memory at a time.
        Try
            ' All three are reset so that a paged load does not inherit counts or records from an
            ' earlier call.
            gRecordSent = 0
            mRecordCount = 0
            transferInventoryList = New List(Of TransferInventory)
            '-----------------------------------------------------------------------------------------------------------------
            'Send Request And Get Response Xml From QuickBooks
            '-----------------------------------------------------------------------------------------------------------------
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '-----------------------------------------------------------------------------
            'Get Record Data Start in chunk size
            '-----------------------------------------------------------------------------
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The first page is parsed from gResponse before the table is touched. A parse failure
            ' here is caught and logged inside the parser, and the reset below still runs.
            WalkTransferInventoryQueryRs(transferInventoryList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Here the table is cleared or recreated after the first page has been requested and
            ' parsed but before it is written.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If

            'Open a connection to the database
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TransferInventory Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            'Fill the DB
            SendResponseToDatabase(transferInventoryList)

            'get the total number of records and quits if any error is encountered
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            'variables to control the request
            mRecordCount += Integer.Parse(gRetCount)
            ' By here gtotalRecord holds returned plus remaining from the first page, and
            ' mRecordCount the records already returned. The loop below requests pages until the
            ' two meet. For example, 1,000 returned and 1,450 remaining gives 2,450, reached after
            ' two more pages. Progress for the first page was reported against the count from
            ' GetRecordCount, since gtotalRecord is only replaced after that page is written.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            '-----------------------------------------------------------------------------
            'Get Record Data Continue in chunk size
            '-----------------------------------------------------------------------------
            Do While mRecordCount < gtotalRecord
                ' Each page gets a new list, so only the current page's records are passed to the
                ' writer.
                transferInventoryList = New List(Of TransferInventory)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' False continues the iterator opened by the first call instead of starting a new
                ' one.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' mRecordCount grows before parsing. A page that fails to parse, whose error is
                ' caught inside the parser, still counts toward the total, so the loop keeps
                ' moving. A page that comes back empty ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
                ' With no explicit response, this page is parsed from gResponse as the
                ' continuation request above left it.
                WalkTransferInventoryQueryRs(transferInventoryList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(transferInventoryList)

                ' The trace for each page receives the running count as text instead of the
                ' response.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop

            ' True here also covers the case where the loop ended early on an empty page.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block TransferInventory  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'RefreshFromQB    Refresh all the records from QB to the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function RefreshFromQB() As Boolean
        ' Brings changed transfers into the database. When gHandlesDeletedTxnFromQB is set,
        ' deleted transactions are handled first. Then one refresh request fetches the changed
        ' records. Unlike Populate, an empty result returns False.
        Try

            glog.LogEntry(gInfo, "Refreshing TransferInventory Table.", gMyName)

            RaiseEvent StatusEvent("Refreshing TransferInventory Table.")
            gRecordSent = 0
            transferInventoryList = New List(Of TransferInventory)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Send Request And Get Response Xml From QuickBooks
            If gHandlesDeletedTxnFromQB Then
                ' Deletions are applied before the changed records are fetched. Errors there are
                ' caught inside that method and do not stop the refresh.
                HandlesDeletedTxnFromQB()
            End If
            ' The refresh request fills gResponse, which the checks and the parser below read.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName)
                ' An empty refresh response returns before any status is read, and nothing is
                ' written.
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "TransferInventory: " & gStatusMessage, gMyName)
                Return False
            End If

            If gStatusCode = "0" Then
                ' The refresh trace is saved separately from the populate trace, before parsing.
                TraceRefreshSave(TableNameQB)

                WalkTransferInventoryQueryRs(transferInventoryList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The progress total is reset to the number of changed records in this response.
                gtotalRecord = transferInventoryList.Count
                gRecordSent = 0

                'Fill the DB
                SendResponseToDatabase(transferInventoryList)

                ' A refresh writes whatever came back in this one response. No paging is done on
                ' this path.
                Return True
            End If

            ' Nothing changed since the last run, or the feature is off. This is logged as
            ' information, but the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "TransferInventory table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            ' This is the same no-match case with the table name prefixed to the message, and it
            ' is also logged as information.
            If gStatusMessage = "TransferInventory table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            ' Any other message is treated as an error. It is logged, but not passed to NewError.
            glog.LogEntry(gError, "Error Refreshing TransferInventory table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing TransferInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'HandlesDeletedTxnFromQB    Handles deleted TXN from QuickBooks DB
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub HandlesDeletedTxnFromQB()
        ' Applies QuickBooks deletions to the database. Errors are logged and swallowed, so the
        ' refresh that follows still runs.
        Try
            ' The deleted-transaction request is made for this table, and GetAttributesTxnDeleted
            ' then sets the status code checked below.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            ' Only status 0 goes on to walk the deleted list. Any other code leaves the database
            ' unchanged, and the refresh that follows still runs.
            If gStatusCode = "0" Then
                ' Walking the reply fills gTxnDeletedRetList, which both options below loop over.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim IsTxnDeleted As Boolean = True
                    ' The two options run one after the other. With both on, every deletion is
                    ' applied to the database before any entry is sent by the second loop.
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        ' Lines go first, then the transferinventory row, then the matching row in
                        ' the transaction table, all keyed by the deleted TxnID. IsTxnDeleted is
                        ' passed to each call and decides whether the deletion is logged.
                        DeleteChildRecordFromDB("transferinventorylineret", _txnDeletedRec.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _txnDeletedRec.TxnID, IsTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", _txnDeletedRec.TxnID, IsTxnDeleted)
                        If IsTxnDeleted Then
                            ' The log entry uses the record's PrintData text and the source name
                            ' TxnDeleted instead of gMyName.
                            glog.LogEntry(gInfo, CStr(_txnDeletedRec.PrintData), "TxnDeleted")
                        End If
                    Next
                End If
                ' This option is separate from the deletion above. Both can be on, and each walks
                ' the full gTxnDeletedRetList.
                If gSendDeletedRecordsToDatabase Then
                    For Each _txnDeletedRec As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_txnDeletedRec)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB TransferInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Update all the records from the database to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Pushes database-side changes to QuickBooks. Records marked for refresh, update, add and
        ' delete are read in that order into one list, their lines are loaded, and each record is
        ' then sent according to its Operation value. A failure on one record is logged and the
        ' next one is tried.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. TransferInventory table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. TransferInventory table.")
            Dim _requestID As Integer
            gRecordSent = 0
            ' Request IDs start at 1 on each run and go into every add and modify header built
            ' below.
            _requestID = 1
            ' Both XML lists are rebuilt for each run. Every send path appends a request and
            ' response pair keyed by the record's TxnID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' Records from all four queries go into this one list, in query order, and are sent in
            ' that order.
            transferInventoryListToUpd = New List(Of TransferInventory)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '-----------------------------------------------------------------------------------------------------------------
            ' Get record from database
            '-----------------------------------------------------------------------------------------------------------------
            'For refreshing purposes
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A Nothing reader is skipped, and the other operations are still read.
            If dataReaderObject IsNot Nothing Then
                ' Each row becomes a TransferInventory through SetDataFromDB. The reader is read
                ' to its end before dataReaderObject is replaced by the next query's reader.
                While (dataReaderObject.Read())
                    Dim tempTransferInventory As New TransferInventory
                    tempTransferInventory.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(tempTransferInventory)
                End While
                ' The reader is closed before dataReaderObject is reassigned, so only one of these
                ' readers is open at a time.
                dataReaderObject.Close()
            End If
            'Update records from database
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempTransferInventory As New TransferInventory
                    tempTransferInventory.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(tempTransferInventory)
                End While
                dataReaderObject.Close()
            End If

            'adding records from database
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempTransferInventory As New TransferInventory
                    tempTransferInventory.SetDataFromDB(dataReaderObject)
                    ' Records marked for adding carry the database's own TxnID. After a successful
                    ' add with gRefreshDatabase set, AddRecords replaces their row with the one
                    ' QuickBooks returns.
                    transferInventoryListToUpd.Add(tempTransferInventory)
                End While
                dataReaderObject.Close()
            End If

            'deleting records from database
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempTransferInventory As New TransferInventory
                    tempTransferInventory.SetDataFromDB(dataReaderObject)
                    transferInventoryListToUpd.Add(tempTransferInventory)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' All lines are loaded before anything is sent, so each request is built from a
            ' complete transfer.
            For Each _record As TransferInventory In transferInventoryListToUpd
                '-----------------------------------------------------------------------------------------------------------------
                ' Get data from the child db table
                '-----------------------------------------------------------------------------------------------------------------
                dataReaderObject = GetDataRecordsByTableChildName("transferinventorylineret", _record.TxnID)
                ' Each record's lines are read by its TxnID and appended to that record's line
                ' list.
                While (dataReaderObject.Read())
                    Dim _tempTransferInventoryLineRet As New TransferInventoryLineRet
                    _tempTransferInventoryLineRet.SetDataFromDB(dataReaderObject)
                    _record.transferInventoryLineRetList.Add(_tempTransferInventoryLineRet)
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '-----------------------------------------------------------------------------------------------------------------
            ' Update records from the database to QuickBooks
            '-----------------------------------------------------------------------------------------------------------------
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' These counts come from the current table entry and are the totals shown beside the
            ' running counters in RecordEvent.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' This second pass does the sending, one record at a time, in the order the records
            ' were read.
            For Each _record As TransferInventory In transferInventoryListToUpd
                ' The inner Try keeps a failure on one record from ending the run. The outer Try
                ' covers only the reads above and the final trace.
                Try
                    '-----------------------------------------------------------------------------------------------------------------
                    ' Deletes Records
                    '-----------------------------------------------------------------------------------------------------------------
                    gIDKEYUpdating = _record.TxnID
                    ' Both globals are set before dispatch. RefreshRecords queries QuickBooks by
                    ' gIDKEYUpdating. The add, modify and refresh paths copy gUserData onto the
                    ' record they write back, because the parser never reads UserData.
                    gUserData = _record.UserData
                    ' Operation must match one of these four strings exactly; any other value
                    ' sends nothing.
                    If _record.Operation = "delete" Then
                        ' Operation holds one string, so only one of the four tests can match for
                        ' a record.
                        DeleteRecords(_record)
                    End If
                    '-----------------------------------------------------------------------------------------------------------------
                    ' Add Records
                    '-----------------------------------------------------------------------------------------------------------------
                    If _record.Operation = "add" Then
                        AddRecords(_record, _requestID)
                    End If
                    '-----------------------------------------------------------------------------------------------------------------
                    ' Modify Records
                    '-----------------------------------------------------------------------------------------------------------------
                    If _record.Operation = "update" Then
                        ' Modify and add draw on the same request ID counter, so IDs do not repeat
                        ' across the two within a run.
                        ModRecords(_record, _requestID)
                    End If

                    ' Refresh takes no request ID. It re-reads the record by gIDKEYUpdating, which
                    ' was set above.
                    If _record.Operation = "refresh" Then
                        RefreshRecords(_record)
                    End If
                    ' The request ID grows for every record, even when its send fails, so IDs stay
                    ' unique within one run.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks TransferInventory table. TxnID:" & _record.TxnID & ". " & ex.Message, gMyName)
                    ' NewError receives gIDKEYUpdating, which still holds this record's TxnID.
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' A cancel between records leaves the records already sent as they are, and no
                ' update trace is saved.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            ' True is returned even when single records failed. Those failures are in the log and
            ' the error list.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks TransferInventory table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Refresh records from QuickBooks into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub RefreshRecords(_tempTransferInventory As TransferInventory)
        ' Re-reads one transfer from QuickBooks by gIDKEYUpdating and overwrites the database
        ' copy, keeping the UserData read from the database.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------------------------------
            'Send Request And Get Response Xml From QuickBooks
            '-----------------------------------------------------------------------------------------------------------------
            SendRequestToQB_TxnID(TableNameQB, qbTableName.TransferInventory, gIDKEYUpdating)
            ' The status read here decides whether the reply is parsed. Severity is tested, not
            ' the status code.
            GetAttributes(TableNameQB)
            ' Any severity other than Error, with a non-empty response, counts as success and is
            ' parsed.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' A new list is used so that only this reply's record is written.
                transferInventoryList = New List(Of TransferInventory)
                WalkTransferInventoryQueryRs(transferInventoryList, gResponse)
                ' First throws when the response holds no TransferInventoryRet, and the catch
                ' below logs it with the TxnID.
                transferInventoryList.First.UserData = gUserData
                SendResponseToDatabase(transferInventoryList)
                ' Throughout this class, gOperationResult is set just before each
                ' SetOperationFieldTxnID call, which itself takes only the table and a TxnID.
                gOperationResult = "Refreshed"
                ' The operation field is marked on the TxnID parsed from the reply.
                SetOperationFieldTxnID(TableNameDB, transferInventoryList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match message gets an extra warning, but it is still logged and recorded
                ' as an error below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "TransferInventory is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database TransferInventory Table. " & gStatusMessage, gMyName)
                ' NewError is given gIDKEYUpdating, so the error list shows which TxnID could not
                ' be refreshed.
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Delete records from QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub DeleteRecords(_tempTransferInventory As TransferInventory)
        ' Deletes one transfer in QuickBooks and, when gRefreshDatabase is set, removes its rows
        ' from the database as well.
        Try
            ' Deletes are refused in trial mode before anything is sent, and the record is left as
            ' it is.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempTransferInventory.TxnID, TableNameQB)
            ' The request and response are recorded before the status check so failures are kept
            ' too. gResponseQBError is appended to the response text.
            gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                ' gRecordDeleted is not reset anywhere in this class. The event reports it against
                ' gRecordDeleteCount, which UpdateQB took from the table list.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempTransferInventory.TxnID, gMyName)
                If gRefreshDatabase Then
                    ' Here the parent row is deleted before its lines, the reverse of the order in
                    ' HandlesDeletedTxnFromQB.
                    DeleteTxnRecordFromDB(TableNameDB, _tempTransferInventory.TxnID)
                    DeleteChildRecordFromDB("transferinventorylineret", _tempTransferInventory.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempTransferInventory.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
                Exit Sub
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                ' The record's TxnID and the QuickBooks status message both go into the log line.
                glog.LogEntry(gError, "Error deleting record. Table: TransferInventory. Record: " & _tempTransferInventory.TxnID & ". " & gStatusMessage, gMyName)
                ' The operation field is marked Error only when gSetOperationFieldToResult is set.
                ' Otherwise the row keeps its delete mark and is tried again on the next run.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                End If
                ' No exception is thrown on a rejected delete. UpdateQB moves on to the next
                ' record.
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Add records from the database into QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub AddRecords(_tempTransferInventory As TransferInventory, _requestID As Integer)
        ' Sends one database record to QuickBooks as a new transfer. CheckBeforeSend_AddRq returns
        ' an empty string when the record can be sent, and the reason otherwise.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _checkBeforeSend As String = ""

            '-----------------------------------------------------------------------------------------------------------------
            '   Check if the record has all the required fields before sended to QB
            '-----------------------------------------------------------------------------------------------------------------
            _checkBeforeSend = _tempTransferInventory.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then


                ' The header carries this record's request ID. The body and footer are added to
                ' the same request held by gXmlBuilder.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                '-----------------------------------------------------------------------------------------------------------------
                '   Call BUILD AddRq XML Request to add a record to QuickBooks. transferinventoryAdd
                '-----------------------------------------------------------------------------------------------------------------
                _checkBeforeSend = _tempTransferInventory.BuildXml_AddRq
                If _checkBeforeSend <> "" Then
                    ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                    ' error) ends the add before anything is sent, and marks the row as a failed
                    ' add.
                    gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, _checkBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                ' The footer closes the request only after the body has been built without error.
                BuildXmlTableFooterAddRq(TableNameQB)

                '-----------------------------------------------------------------------------------------------------------
                '   Call Add and Get response
                '-----------------------------------------------------------------------------------------------------------
                gResponse = gXmlBuilder.NewSendRequest()

                '-----------------------------------------------------------------------------------------------------------
                '   Get response attributes from Add response
                '-----------------------------------------------------------------------------------------------------------
                GetAttributesFromAddRs(TableNameQB)

                ' This value is provisional; the branches below may replace it with Added or
                ' Error.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    ' When there is no QuickBooks error text, the severity itself is stored as the
                    ' provisional result.
                    gOperationResult = gStatusSeverity
                End If
                ' The recorded request is read from the builder after sending, so it is the text
                ' that was sent.
                gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gResponse))

                '-----------------------------------------------------------------------------------------------------------
                '   Transferring TransferInventory records from the database to QuickBooks
                '-----------------------------------------------------------------------------------------------------------
                ' gRecordAdded is counted only when the add succeeded.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    ' Progress is reported against gRecordAddCount, the insert count taken from
                    ' the table list in UpdateQB.
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The row stored under the database's TxnID is removed and replaced by the
                        ' record parsed from the add response, which carries the TxnID QuickBooks
                        ' returned. The operation field is then set on that returned TxnID.
                        DeleteTxnRecordFromDB(TableNameDB, _tempTransferInventory.TxnID)
                        DeleteChildRecordFromDB("transferinventorylineret", _tempTransferInventory.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        transferInventoryList = New List(Of TransferInventory)
                        ' True makes the parser look for TransferInventoryAddRs, the element an
                        ' add reply uses.
                        WalkTransferInventoryQueryRs(transferInventoryList, gResponse, True)
                        ' UserData from the database record is copied on, so the rewritten row
                        ' keeps it. First throws if the reply held no TransferInventoryRet, and
                        ' the outer catch logs that with the database TxnID.
                        transferInventoryList.First.UserData = gUserData
                        SendResponseToDatabase(transferInventoryList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, transferInventoryList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                        End If
                    End If
                    Exit Sub
                Else
                    ' gIDKEYUpdating holds this record's database TxnID, set by UpdateQB before
                    ' the dispatch.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: TransferInventory. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    ' A rejected add always marks the row Error, whatever
                    ' gSetOperationFieldToResult says. A record that fails the pre-send check is
                    ' marked only when that option is on.
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                ' The check message is logged as this record's response, since nothing reached
                ' QuickBooks.
                gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, _checkBeforeSend))
                ' The log line combines the database TxnID with the reason the check gave.
                glog.LogEntry(gError, "TransferInventory table. TxnID: " & _tempTransferInventory.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Modify records from the database into QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ModRecords(_tempTransferInventory As TransferInventory, _requestID As Integer)
        ' Sends one edited database record to QuickBooks as a modify request.
        ' CheckBeforeSend_ModRq returns an empty string when the record can be sent.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _NewEditSequence As String = ""
            Dim _checkBeforeSend As String = ""
            '-----------------------------------------------------------------------------------------------------------------
            '   Check if the record has all the required fields before sended to QB
            '-----------------------------------------------------------------------------------------------------------------
            _checkBeforeSend = _tempTransferInventory.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then

                ' The request is rebuilt from the header on each pass. On status code 3200 the
                ' EditSequence is taken from the response, stored on the record, and the request
                ' is sent again. Any other code ends the loop, which repeats for as long as 3200
                ' comes back.
                Do
                    ' The header is rebuilt on each pass, so a resend is built from the record as
                    ' it stands now, including the EditSequence stored on the previous pass.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    '-----------------------------------------------------------------------------------------------------------------
                    '   Call BUILD ModRq XML Request to modify a record to QuickBooks. transferinventoryMod
                    '-----------------------------------------------------------------------------------------------------------------
                    _checkBeforeSend = _tempTransferInventory.BuildXml_ModRq
                    If _checkBeforeSend <> "" Then
                        ' A non-empty result from BuildXml_ModRq (which has logged and recorded
                        ' the error) ends the edit before anything is sent, and marks the row as a
                        ' failed edit.
                        gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    '-----------------------------------------------------------------------------------------------------------
                    '   Call Modify and Get response
                    '-----------------------------------------------------------------------------------------------------------
                    gResponse = gXmlBuilder.NewSendRequest()

                    '-----------------------------------------------------------------------------------------------------------
                    '   Get response attributes from Modify response
                    '-----------------------------------------------------------------------------------------------------------
                    GetAttributesFromModRs(TableNameQB)

                    ' For example, a first reply with code 3200 stores the returned EditSequence
                    ' and loops. A second reply with code 0 leaves the loop and is handled below.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If

                    Dim _modRs As New List(Of TransferInventory)
                    ' The response is parsed with _ModRs True so TransferInventoryModRs is looked
                    ' up. First throws if it holds no TransferInventoryRet.
                    WalkTransferInventoryQueryRs(_modRs, gResponse, False, True)
                    ' The new EditSequence is kept on the record object itself, which is what
                    ' BuildXml_ModRq builds the next request from.
                    _tempTransferInventory.EditSequence = _modRs.First.EditSequence
                Loop

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' When the loop ran more than once, only the last attempt's request and reply are
                ' recorded.
                gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gResponse))

                '-----------------------------------------------------------------------------------------------------------
                '   Transferring TransferInventory record from the database to QuickBook
                '-----------------------------------------------------------------------------------------------------------
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' The result is set before the branch, so the refresh path below marks the row
                    ' Updated without setting it again.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        transferInventoryList = New List(Of TransferInventory)
                        ' On success the row is rewritten from the modify response, so the stored
                        ' EditSequence and TimeModified match QuickBooks for the next edit.
                        WalkTransferInventoryQueryRs(transferInventoryList, gResponse, False, True)
                        ' As in the add path, UserData is copied from the database record. First
                        ' throws on a reply that has no TransferInventoryRet.
                        transferInventoryList.First.UserData = gUserData

                        SendResponseToDatabase(transferInventoryList)
                        SetOperationFieldTxnID(TableNameDB, transferInventoryList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                        End If
                    End If
                    Exit Sub
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: TransferInventory. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    ' A rejected edit always marks the row Error, whatever
                    ' gSetOperationFieldToResult says.
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                    ' No exception is raised on a rejected edit. UpdateQB goes on to the next
                    ' record.
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Exit Sub
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempTransferInventory.TxnID, _checkBeforeSend))
                glog.LogEntry(gError, "TransferInventory table. TxnID: " & _tempTransferInventory.TxnID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTransferInventory.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub

            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. TransferInventory table. TxnID:" & _tempTransferInventory.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub SendResponseToDatabase(_transferInventoryList As List(Of TransferInventory))
        Try
            ' SQLServer and Azure share a path, and any other DbType writes nothing. Errors
            ' here are only logged and are not recorded with NewError.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    ' Each writer uses its own provider's command object and connection field. The
                    ' branch is picked only by gDatabaseSchema.DbType.
                    AccessPopulate(_transferInventoryList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_transferInventoryList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_transferInventoryList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_transferInventoryList)

                Case DatabaseType.Oracle
                    OraclePopulate(_transferInventoryList)

            End Select


        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending TransferInventory Response to database. " & ex.Message, gMyName)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Access
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub AccessPopulate(_transferInventoryList As List(Of TransferInventory))
        ' CommandText is declared outside the loop so the catch can log the SQL built for the
        ' record that failed.
        Dim sqlstr As String = ""
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        ' tempRecordCount is declared once for the batch. The condition that fills it reads only
        ' globals, so it is either refreshed for every record or stays 0 for every record.
        Dim tempRecordCount As Object = 0
        ' itemscount2Pop totals the batch's lines during the first pass. The line pass uses it as
        ' the total in ChildRecordEvent.
        Dim itemscount2Pop As Long = 0

        ' Each transfer has its own Try, so one bad record is logged with its SQL text and the
        ' rest of the batch continues.
        For Each _record As TransferInventory In _transferInventoryList
            Try
                '-----------------------------------------------------------------------------
                ' Check for cancel flag
                '-----------------------------------------------------------------------------
                If gCancel Then
                    ' A cancel here leaves the rows already written in place and skips the line
                    ' pass entirely.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' CommandText is emptied first, so a failure in the lookup logs no SQL left over
                ' from the previous record.
                CommandText = ""
                RaiseEvent StatusEvent("Sending to database: TransferInventory")

                ' The existence check runs only when UserData is supported, the append mode is
                ' empty, or the table already had rows. When none of these holds, the query is
                ' skipped and tempRecordCount stays at its starting 0, so the record is inserted
                ' without a lookup.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlstr = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    ' commandAccess is a shared command field. It is replaced for each statement
                    ' and runs on the open oConnAccess connection.
                    commandAccess = New OleDbCommand(sqlstr, oConnAccess)
                    ' If() turns a Nothing TxnID into an empty string so the parameter always
                    ' carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_record.TxnID, ""))
                    ' A matching TxnID gives a count above 0 and selects the UPDATE branch. A
                    ' count of 0 selects INSERT.
                    tempRecordCount = commandAccess.ExecuteScalar
                End If

                ' tempRecordCount is an Object holding the COUNT(*) scalar, so this comparison
                ' with 0 is made through late binding.
                If tempRecordCount > 0 Then
                    ' The UPDATE is assembled fragment by fragment. Each field after the first
                    ' adds ",Column=@Name", and the Replace further down removes the stray comma
                    ' when TimeCreated is absent.
                    CommandText = "UPDATE transferinventory Set "
                    commandAccess = New OleDbCommand
                    ' OleDb binds parameters by position, not by name. Each AddWithValue must
                    ' therefore come in the same order as its placeholder in CommandText. TxnID is
                    ' added last because WHERE TxnID=@TxnID is the last placeholder. Moving one
                    ' field block without moving its SQL fragment shifts every later value into
                    ' the wrong column.
                    With commandAccess
                        .Parameters.Clear()

                        If _record.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text using the current culture's date
                            ' formats.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            ' When TimeCreated is present it opens the SET list, and every
                            ' fragment after it starts with a comma.
                            CommandText = CommandText + "TimeCreated=@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            CommandText = CommandText + ",TimeModified=@TimeModified"
                        End If
                        ' The stored EditSequence is overwritten on each update that carries one,
                        ' which keeps it in step with the last reply from QuickBooks.
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            CommandText = CommandText + ",EditSequence=@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            ' Int32.Parse throws on a TxnNumber that is not a whole number. The
                            ' catch below then logs the SQL text and skips this transfer.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            CommandText = CommandText + ",TxnNumber=@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            CommandText = CommandText + ",TxnDate=@TxnDate"
                        End If
                        ' From RefNumber to Memo, an empty value is written as NULL instead of
                        ' being left out, so a field cleared in QuickBooks is cleared in the
                        ' database too. The fields before and after this block are written only
                        ' when present, so an empty TimeModified, EditSequence or UserData never
                        ' overwrites a stored one.
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                        Else
                            ' Convert.DBNull is DBNull.Value, which OleDb sends as a NULL
                            ' parameter.
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' The fragment is appended in both branches, so for these fields the
                        ' number of placeholders always matches the number of parameters.
                        CommandText = CommandText + ",RefNumber=@RefNumber"
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _record.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is bracketed so the name is read as a column, and its parameter is
                        ' named @FooMemo. The MySQL and Oracle paths use a plain Memo.
                        CommandText = CommandText + ",[Memo]=@FooMemo"
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            ' ExternalGUID, like UserData, is set only when the record has a
                            ' value.
                            CommandText = CommandText + ",ExternalGUID=@ExternalGUID"
                        End If

                        ' UserData is left out when empty, so a value stored in the database is
                        ' kept when QuickBooks sends the record again without it.
                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            CommandText = CommandText + ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty and TimeModified present, the text
                        ' starts "UPDATE transferinventory Set ,TimeModified=@TimeModified". The
                        ' Replace drops that comma to give "Set TimeModified=@TimeModified".
                        CommandText = CommandText.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        If _record.TxnID <> "" Then
                            ' The TxnID parameter is added after every SET parameter, matching its
                            ' place at the end of the text.
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            CommandText = CommandText + " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' The command is disposed after each statement. The connection is not closed
                    ' here and serves the rest of the batch.
                    commandAccess.Dispose()
                    ' gRowsUpdated counts the UPDATE statements run. Together with gRowsAdded it
                    ' forms the progress count raised below.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    fields = ""
                    fieldvalues = ""
                    CommandText = "INSERT INTO transferinventory ( "
                    commandAccess = New OleDbCommand
                    ' Field names, placeholders and parameters are all appended in one order,
                    ' which OleDb needs because it binds by position. Only non-empty fields are
                    ' listed, so the columns left out get their table defaults.
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the first column and the only one added without a leading
                        ' comma.
                        If _record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            fields = fields + "TxnID"
                            fieldvalues = fieldvalues + "@TxnID"
                        End If
                        If _record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            fields = fields + ",TimeCreated"
                            fieldvalues = fieldvalues + ",@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            fields = fields + ",TimeModified"
                            fieldvalues = fieldvalues + ",@TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            fields = fields + ",EditSequence"
                            fieldvalues = fieldvalues + ",@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            ' The same Int32.Parse as in the update branch applies, so a
                            ' non-numeric TxnNumber also stops this insert.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            fields = fields + ",TxnNumber"
                            fieldvalues = fieldvalues + ",@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            fields = fields + ",TxnDate"
                            fieldvalues = fieldvalues + ",@TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                            fields = fields + ",RefNumber"
                            fieldvalues = fieldvalues + ",@RefNumber"
                        End If
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                            fields = fields + ",FromInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_ListID"
                        End If
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                            fields = fields + ",FromInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_FullName"
                        End If
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                            fields = fields + ",ToInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_ListID"
                        End If
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                            fields = fields + ",ToInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_FullName"
                        End If
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                            fields = fields + ",FromInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                        End If
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                            fields = fields + ",FromInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                        End If
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                            fields = fields + ",ToInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                        End If
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                            fields = fields + ",ToInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                        End If
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _record.Memo)
                            ' Memo is bracketed in the column list and bound as @FooMemo, as in
                            ' the UPDATE.
                            fields = fields + ",[Memo]"
                            fieldvalues = fieldvalues + ",@FooMemo"
                        End If
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            fields = fields + ",ExternalGUID"
                            fieldvalues = fieldvalues + ",@ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            fields = fields + ",UserData"
                            fieldvalues = fieldvalues + ",@UserData"
                        End If

                        ' Example: a record with only TxnID and TxnDate gives "INSERT INTO
                        ' transferinventory ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                        CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' gRowsAdded and gRowsUpdated are never reset in this class. The progress count
                ' therefore keeps rising across every batch of a block or date-chunk load.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' The line count is added only after this record's own write has finished. A
                ' transfer whose parent write threw does not add its lines to the total that
                ' ChildRecordEvent reports.
                itemscount2Pop += _record.transferInventoryLineRetList.Count

            Catch ex As Exception
                ' The log line carries the TxnID and the SQL text built so far, which shows how
                ' far the statement got before it failed.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next

        ' Lines are written in a second pass, after every parent row of the batch. A parent whose
        ' own row raised an error above still gets its lines inserted here.
        If gSupportSubTablesPopulate Then
            '-----------------------------------------------------------------------------------------------------------
            'Start a loop to send the response to the database. This is for the subtables
            '-----------------------------------------------------------------------------------------------------------
            For Each _record As TransferInventory In _transferInventoryList 'for subtables
                If _record.transferInventoryLineRetList.Count > 0 Then
                    Try

                        '-----------------------------------------------------------------------------
                        ' Check for cancel flag
                        '-----------------------------------------------------------------------------
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' All stored lines of this transfer are deleted before its current lines
                        ' are inserted, so the line table holds exactly the lines of the latest
                        ' response. A transfer whose response has no lines is passed over by the
                        ' check above and keeps whatever lines were stored.
                        DeleteChildRecordFromDB("transferinventorylineret", _record.TxnID)

                        RaiseEvent ChildTableEvent("TransferInventoryLineRet")
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")

                        ' tempChildRecord restarts at 0 for each transfer and counts its lines for
                        ' ChildRecordEvent.
                        Dim tempChildRecord As Long = 0
                        For Each _childRecord As TransferInventoryLineRet In _record.transferInventoryLineRetList
                            tempChildRecord = tempChildRecord + 1
                            RaiseEvent ChildRecordEvent(tempChildRecord, itemscount2Pop)
                            'Keep the child records for the table
                            fields = ""
                            fieldvalues = ""
                            ' Each line gets its own INSERT, built like the parent insert from
                            ' non-empty fields only.
                            CommandText = "INSERT INTO transferinventorylineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID leads the column list without a comma, as TxnID does
                                ' for the parent.
                                If _childRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _childRecord.TxnLineID)
                                    fields = fields + "TxnLineID"
                                    fieldvalues = fieldvalues + "@TxnLineID"
                                End If
                                If _childRecord.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _childRecord.ItemRef_ListID)
                                    fields = fields + ",ItemRef_ListID"
                                    fieldvalues = fieldvalues + ",@ItemRef_ListID"
                                End If
                                If _childRecord.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _childRecord.ItemRef_FullName)
                                    fields = fields + ",ItemRef_FullName"
                                    fieldvalues = fieldvalues + ",@ItemRef_FullName"
                                End If
                                If _childRecord.QuantityTransferred <> "" Then
                                    ' Convert.ToDecimal throws on non-numeric quantity text. The
                                    ' catch around this transfer then ends its line inserts, and
                                    ' lines already inserted stay.
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(_childRecord.QuantityTransferred))
                                    fields = fields + ",QuantityTransferred"
                                    fieldvalues = fieldvalues + ",@QuantityTransferred"
                                End If
                                If _childRecord.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _childRecord.SerialNumber)
                                    fields = fields + ",SerialNumber"
                                    fieldvalues = fieldvalues + ",@SerialNumber"
                                End If
                                If _childRecord.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _childRecord.LotNumber)
                                    fields = fields + ",LotNumber"
                                    fieldvalues = fieldvalues + ",@LotNumber"
                                End If
                                If _childRecord.FromInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _childRecord.FromInvSiteLocRef_ListID)
                                    fields = fields + ",FromInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                                End If
                                If _childRecord.FromInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _childRecord.FromInvSiteLocRef_FullName)
                                    fields = fields + ",FromInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                                End If
                                If _childRecord.ToInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _childRecord.ToInvSiteLocRef_ListID)
                                    fields = fields + ",ToInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                                End If
                                If _childRecord.ToInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _childRecord.ToInvSiteLocRef_FullName)
                                    fields = fields + ",ToInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                                End If
                                ' PARENT_IDKEY holds the parent's TxnID and is what ties each line
                                ' row to its transferinventory row.
                                If _childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childRecord.PARENT_IDKEY)
                                    fields = fields + ",PARENT_IDKEY"
                                    fieldvalues = fieldvalues + ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 is treated as unset and leaves the column out.
                                ' The parser gives every line its 1-based position, so parsed
                                ' lines always carry one.
                                If _childRecord.SeqNum <> -1 Then
                                    ' SeqNum goes in as its string form, not as a number.
                                    .Parameters.AddWithValue("@SeqNum", _childRecord.SeqNum.ToString)
                                    fields = fields + ",SeqNum"
                                    fieldvalues = fieldvalues + ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, ItemRef_ListID, PARENT_IDKEY and
                                ' SeqNum 1 gives "INSERT INTO transferinventorylineret (
                                ' TxnLineID,ItemRef_ListID,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@PARENT_IDKEY,@SeqNum )".
                                CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = CommandText

                            End With

                            commandAccess.ExecuteNonQuery()
                            ' Each line command is disposed straight after it runs. The connection
                            ' stays open for the next line.
                            commandAccess.Dispose()

                        Next

                        ' ChildTableEvent is raised again once this transfer's lines are done. The
                        ' Access path passes the table name, while the other paths pass an empty
                        ' string.
                        RaiseEvent ChildTableEvent("TransferInventoryLineRet") 'Call when Update repeat

                    Catch ex As Exception
                        ' A failure stops only the remaining lines of this transfer. The next
                        ' transfer's lines are still deleted and inserted.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                End If

            Next
        End If


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' SQLServer
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub SQLServerPopulate(_transferInventoryList As List(Of TransferInventory))
        ' The locals match the Access writer: one SQL text and one lookup result per batch, reused
        ' record by record.
        Dim sqlstr As String = ""
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        Dim itemscount2Pop As Long = 0

        For Each _record As TransferInventory In _transferInventoryList
            Try
                '-----------------------------------------------------------------------------
                ' Check for cancel flag
                '-----------------------------------------------------------------------------
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                CommandText = ""
                RaiseEvent StatusEvent("Sending to database: TransferInventory")

                ' The existence check follows the same rule as the Access path. SqlClient binds
                ' @-parameters by name.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlstr = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    ' commandSQL runs on oConnSQL, which serves both SQL Server and Azure.
                    commandSQL = New SqlClient.SqlCommand(sqlstr, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_record.TxnID, ""))
                    tempRecordCount = commandSQL.ExecuteScalar
                End If

                If tempRecordCount > 0 Then
                    ' SqlClient binds by name, so the order of the AddWithValue calls does not
                    ' decide which value reaches which column. The SET list still uses the
                    ' leading-comma layout that the Replace below tidies.
                    CommandText = "UPDATE transferinventory Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            CommandText = CommandText + "TimeCreated=@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            CommandText = CommandText + ",TimeModified=@TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            CommandText = CommandText + ",EditSequence=@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            CommandText = CommandText + ",TxnNumber=@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            CommandText = CommandText + ",TxnDate=@TxnDate"
                        End If
                        ' As on Access, fields from RefNumber to Memo are set to NULL when empty,
                        ' and the others are written only when present.
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",RefNumber=@RefNumber"
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _record.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' SQL Server uses the same spelling as Access: the bracketed [Memo] column
                        ' bound as @FooMemo.
                        CommandText = CommandText + ",[Memo]=@FooMemo"
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            CommandText = CommandText + ",ExternalGUID=@ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            CommandText = CommandText + ",UserData=@UserData"
                        End If

                        CommandText = CommandText.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        If _record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            CommandText = CommandText + " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Update and insert counts are kept in the same globals on every database, so
                    ' the progress total reads the same way whichever writer ran.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    fields = ""
                    fieldvalues = ""
                    CommandText = "INSERT INTO transferinventory ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            fields = fields + "TxnID"
                            fieldvalues = fieldvalues + "@TxnID"
                        End If
                        If _record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            fields = fields + ",TimeCreated"
                            fieldvalues = fieldvalues + ",@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            fields = fields + ",TimeModified"
                            fieldvalues = fieldvalues + ",@TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            fields = fields + ",EditSequence"
                            fieldvalues = fieldvalues + ",@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            fields = fields + ",TxnNumber"
                            fieldvalues = fieldvalues + ",@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            fields = fields + ",TxnDate"
                            fieldvalues = fieldvalues + ",@TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                            fields = fields + ",RefNumber"
                            fieldvalues = fieldvalues + ",@RefNumber"
                        End If
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                            fields = fields + ",FromInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_ListID"
                        End If
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                            fields = fields + ",FromInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_FullName"
                        End If
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                            fields = fields + ",ToInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_ListID"
                        End If
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                            fields = fields + ",ToInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_FullName"
                        End If
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                            fields = fields + ",FromInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                        End If
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                            fields = fields + ",FromInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                        End If
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                            fields = fields + ",ToInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                        End If
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                            fields = fields + ",ToInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                        End If
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _record.Memo)
                            fields = fields + ",[Memo]"
                            fieldvalues = fieldvalues + ",@FooMemo"
                        End If
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            fields = fields + ",ExternalGUID"
                            fieldvalues = fieldvalues + ",@ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            fields = fields + ",UserData"
                            fieldvalues = fieldvalues + ",@UserData"
                        End If

                        CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' GlobalVariable.gRowsUpdated is the same global as gRowsUpdated, written here
                ' with its module name.
                RaiseEvent RecordEvent(gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                itemscount2Pop += _record.transferInventoryLineRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next

        ' Lines are touched only when gSupportSubTablesPopulate is set. Without it this writer
        ' leaves transferinventorylineret exactly as it was.
        If gSupportSubTablesPopulate Then
            '-----------------------------------------------------------------------------------------------------------
            'Start a loop to send the response to the database. This is for the subtables
            '-----------------------------------------------------------------------------------------------------------
            For Each _record As TransferInventory In _transferInventoryList 'for subtables
                If _record.transferInventoryLineRetList.Count > 0 Then
                    Try

                        '-----------------------------------------------------------------------------
                        ' Check for cancel flag
                        '-----------------------------------------------------------------------------
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The same delete-then-insert order as on Access applies, so the line
                        ' table ends up with only the lines from this response for each transfer
                        ' that has lines.
                        DeleteChildRecordFromDB("transferinventorylineret", _record.TxnID)

                        RaiseEvent ChildTableEvent("TransferInventoryLineRet")
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")


                        Dim tempChildRecord As Long = 0
                        For Each _childRecord As TransferInventoryLineRet In _record.transferInventoryLineRetList
                            tempChildRecord = tempChildRecord + 1
                            RaiseEvent ChildRecordEvent(tempChildRecord, itemscount2Pop)
                            'Keep the child records for the table
                            fields = ""
                            fieldvalues = ""
                            CommandText = "INSERT INTO transferinventorylineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If _childRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _childRecord.TxnLineID)
                                    fields = fields + "TxnLineID"
                                    fieldvalues = fieldvalues + "@TxnLineID"
                                End If
                                If _childRecord.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _childRecord.ItemRef_ListID)
                                    fields = fields + ",ItemRef_ListID"
                                    fieldvalues = fieldvalues + ",@ItemRef_ListID"
                                End If
                                If _childRecord.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _childRecord.ItemRef_FullName)
                                    fields = fields + ",ItemRef_FullName"
                                    fieldvalues = fieldvalues + ",@ItemRef_FullName"
                                End If
                                If _childRecord.QuantityTransferred <> "" Then
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(_childRecord.QuantityTransferred))
                                    fields = fields + ",QuantityTransferred"
                                    fieldvalues = fieldvalues + ",@QuantityTransferred"
                                End If
                                If _childRecord.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _childRecord.SerialNumber)
                                    fields = fields + ",SerialNumber"
                                    fieldvalues = fieldvalues + ",@SerialNumber"
                                End If
                                If _childRecord.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _childRecord.LotNumber)
                                    fields = fields + ",LotNumber"
                                    fieldvalues = fieldvalues + ",@LotNumber"
                                End If
                                If _childRecord.FromInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _childRecord.FromInvSiteLocRef_ListID)
                                    fields = fields + ",FromInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                                End If
                                If _childRecord.FromInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _childRecord.FromInvSiteLocRef_FullName)
                                    fields = fields + ",FromInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                                End If
                                If _childRecord.ToInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _childRecord.ToInvSiteLocRef_ListID)
                                    fields = fields + ",ToInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                                End If
                                If _childRecord.ToInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _childRecord.ToInvSiteLocRef_FullName)
                                    fields = fields + ",ToInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                                End If
                                If _childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childRecord.PARENT_IDKEY)
                                    fields = fields + ",PARENT_IDKEY"
                                    fieldvalues = fieldvalues + ",@PARENT_IDKEY"
                                End If
                                If _childRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _childRecord.SeqNum.ToString)
                                    fields = fields + ",SeqNum"
                                    fieldvalues = fieldvalues + ",@SeqNum"
                                End If

                                ' The line INSERT follows the same pattern as on Access, with
                                ' @name placeholders that SqlClient matches by name.
                                CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = CommandText

                            End With

                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("") 'Call when Update repeat
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                        ' The line failure is logged with the parent TxnID and the line SQL built
                        ' so far.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message)
                    End Try
                End If

            Next
        End If


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' MySQL
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub MySQLServerPopulate(_transferInventoryList As List(Of TransferInventory))
        Dim sqlstr As String = ""
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        Dim itemscount2Pop As Long = 0

        For Each _record As TransferInventory In _transferInventoryList
            Try
                '-----------------------------------------------------------------------------
                ' Check for cancel flag
                '-----------------------------------------------------------------------------
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                CommandText = ""
                RaiseEvent StatusEvent("Sending to database: TransferInventory")

                ' The existence check follows the same rule as the Access path. MySQL writes Memo
                ' without brackets and names its parameter @Memo.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlstr = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = @TxnID"
                    ' MySqlCommand runs on oConnMySQL and accepts the same @name placeholders used
                    ' on SQL Server.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlstr, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_record.TxnID, ""))
                    tempRecordCount = commandMySQL.ExecuteScalar
                End If

                If tempRecordCount > 0 Then
                    ' The UPDATE text uses the same leading-comma scheme, and the Replace further
                    ' down strips the comma.
                    CommandText = "UPDATE transferinventory Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            CommandText = CommandText + "TimeCreated=@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            CommandText = CommandText + ",TimeModified=@TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            CommandText = CommandText + ",EditSequence=@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            CommandText = CommandText + ",TxnNumber=@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            CommandText = CommandText + ",TxnDate=@TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' As on the other @-parameter paths, RefNumber and the site references are
                        ' always in the SET list, with NULL when empty.
                        CommandText = CommandText + ",RefNumber=@RefNumber"
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_ListID=@FromInvSiteRef_ListID"
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteRef_FullName=@FromInvSiteRef_FullName"
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_ListID=@ToInvSiteRef_ListID"
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteRef_FullName=@ToInvSiteRef_FullName"
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_ListID=@FromInvSiteLocRef_ListID"
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",FromInvSiteLocRef_FullName=@FromInvSiteLocRef_FullName"
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_ListID=@ToInvSiteLocRef_ListID"
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",ToInvSiteLocRef_FullName=@ToInvSiteLocRef_FullName"
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _record.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        CommandText = CommandText + ",Memo=@Memo"
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            CommandText = CommandText + ",ExternalGUID=@ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            CommandText = CommandText + ",UserData=@UserData"
                        End If

                        CommandText = CommandText.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        If _record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            CommandText = CommandText + " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Each UPDATE run adds one to gRowsUpdated, which feeds the combined progress
                    ' count raised after the branch.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    fields = ""
                    fieldvalues = ""
                    CommandText = "INSERT INTO transferinventory ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _record.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _record.TxnID)
                            fields = fields + "TxnID"
                            fieldvalues = fieldvalues + "@TxnID"
                        End If
                        If _record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_record.TimeCreated))
                            fields = fields + ",TimeCreated"
                            fieldvalues = fieldvalues + ",@TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_record.TimeModified))
                            fields = fields + ",TimeModified"
                            fieldvalues = fieldvalues + ",@TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _record.EditSequence)
                            fields = fields + ",EditSequence"
                            fieldvalues = fieldvalues + ",@EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_record.TxnNumber))
                            fields = fields + ",TxnNumber"
                            fieldvalues = fieldvalues + ",@TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_record.TxnDate))
                            fields = fields + ",TxnDate"
                            fieldvalues = fieldvalues + ",@TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _record.RefNumber)
                            fields = fields + ",RefNumber"
                            fieldvalues = fieldvalues + ",@RefNumber"
                        End If
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID)
                            fields = fields + ",FromInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_ListID"
                        End If
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName)
                            fields = fields + ",FromInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteRef_FullName"
                        End If
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID)
                            fields = fields + ",ToInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_ListID"
                        End If
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName)
                            fields = fields + ",ToInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteRef_FullName"
                        End If
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID)
                            fields = fields + ",FromInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                        End If
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName)
                            fields = fields + ",FromInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                        End If
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID)
                            fields = fields + ",ToInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                        End If
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName)
                            fields = fields + ",ToInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                        End If
                        If _record.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _record.Memo)
                            fields = fields + ",Memo"
                            fieldvalues = fieldvalues + ",@Memo"
                        End If
                        If _record.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _record.ExternalGUID)
                            fields = fields + ",ExternalGUID"
                            fieldvalues = fieldvalues + ",@ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _record.UserData)
                            fields = fields + ",UserData"
                            fieldvalues = fieldvalues + ",@UserData"
                        End If

                        CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Each INSERT run adds one to gRowsAdded for the same progress count.
                    gRowsAdded = gRowsAdded + 1
                End If

                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                itemscount2Pop += _record.transferInventoryLineRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            '-----------------------------------------------------------------------------------------------------------
            'Start a loop to send the response to the database. This is for the subtables
            '-----------------------------------------------------------------------------------------------------------
            For Each _record As TransferInventory In _transferInventoryList 'for subtables
                If _record.transferInventoryLineRetList.Count > 0 Then
                    Try

                        '-----------------------------------------------------------------------------
                        ' Check for cancel flag
                        '-----------------------------------------------------------------------------
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        DeleteChildRecordFromDB("transferinventorylineret", _record.TxnID)

                        RaiseEvent ChildTableEvent("TransferInventoryLineRet")
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")

                        Dim tempChildRecord As Long = 0
                        For Each _childRecord As TransferInventoryLineRet In _record.transferInventoryLineRetList
                            tempChildRecord = tempChildRecord + 1
                            ' Line progress uses the per-transfer count against the batch-wide
                            ' total, as on the other databases.
                            RaiseEvent ChildRecordEvent(tempChildRecord, itemscount2Pop)
                            'Keep the child records for the table
                            fields = ""
                            fieldvalues = ""
                            CommandText = "INSERT INTO transferinventorylineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If _childRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _childRecord.TxnLineID)
                                    fields = fields + "TxnLineID"
                                    fieldvalues = fieldvalues + "@TxnLineID"
                                End If
                                If _childRecord.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _childRecord.ItemRef_ListID)
                                    fields = fields + ",ItemRef_ListID"
                                    fieldvalues = fieldvalues + ",@ItemRef_ListID"
                                End If
                                If _childRecord.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _childRecord.ItemRef_FullName)
                                    fields = fields + ",ItemRef_FullName"
                                    fieldvalues = fieldvalues + ",@ItemRef_FullName"
                                End If
                                If _childRecord.QuantityTransferred <> "" Then
                                    .Parameters.AddWithValue("@QuantityTransferred", Convert.ToDecimal(_childRecord.QuantityTransferred))
                                    fields = fields + ",QuantityTransferred"
                                    fieldvalues = fieldvalues + ",@QuantityTransferred"
                                End If
                                If _childRecord.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _childRecord.SerialNumber)
                                    fields = fields + ",SerialNumber"
                                    fieldvalues = fieldvalues + ",@SerialNumber"
                                End If
                                If _childRecord.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _childRecord.LotNumber)
                                    fields = fields + ",LotNumber"
                                    fieldvalues = fieldvalues + ",@LotNumber"
                                End If
                                If _childRecord.FromInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_ListID", _childRecord.FromInvSiteLocRef_ListID)
                                    fields = fields + ",FromInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_ListID"
                                End If
                                If _childRecord.FromInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@FromInvSiteLocRef_FullName", _childRecord.FromInvSiteLocRef_FullName)
                                    fields = fields + ",FromInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@FromInvSiteLocRef_FullName"
                                End If
                                If _childRecord.ToInvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_ListID", _childRecord.ToInvSiteLocRef_ListID)
                                    fields = fields + ",ToInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_ListID"
                                End If
                                If _childRecord.ToInvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ToInvSiteLocRef_FullName", _childRecord.ToInvSiteLocRef_FullName)
                                    fields = fields + ",ToInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",@ToInvSiteLocRef_FullName"
                                End If
                                If _childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childRecord.PARENT_IDKEY)
                                    fields = fields + ",PARENT_IDKEY"
                                    fieldvalues = fieldvalues + ",@PARENT_IDKEY"
                                End If
                                If _childRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _childRecord.SeqNum.ToString)
                                    fields = fields + ",SeqNum"
                                    fieldvalues = fieldvalues + ",@SeqNum"
                                End If

                                ' The line INSERT is assembled from non-empty fields only, with
                                ' PARENT_IDKEY and SeqNum last.
                                CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = CommandText

                            End With

                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("") 'Call when Update repeat
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                        ' The failure is recorded under this table's name, and the loop moves on
                        ' to the next transfer's lines.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                    End Try
                End If

            Next
        End If


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Oracle
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub OraclePopulate(_transferInventoryList As List(Of TransferInventory))
        Dim sqlstr As String = ""
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        Dim itemscount2Pop As Long = 0

        For Each _record As TransferInventory In _transferInventoryList
            Try
                '-----------------------------------------------------------------------------
                ' Check for cancel flag
                '-----------------------------------------------------------------------------
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                CommandText = ""
                RaiseEvent StatusEvent("Sending to database: TransferInventory")

                ' Oracle uses :name placeholders. The existence check follows the same rule as the
                ' other paths.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Oracle placeholders use a colon, and the parameter objects are named without
                    ' it.
                    sqlstr = "SELECT COUNT(*) FROM transferinventory WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(sqlstr, oConnOracle)
                    ' The parameter named TxnID fills :TxnID. A Nothing TxnID is sent as an empty
                    ' string, as on the other paths.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(_record.TxnID, "")))
                    tempRecordCount = commandOracle.ExecuteScalar
                End If

                If tempRecordCount > 0 Then
                    CommandText = "UPDATE transferinventory Set "
                    commandOracle = New OracleCommand
                    ' The Oracle command here does not set BindByName, so the client binds by
                    ' position. The order of Parameters.Add must follow the order of the
                    ' :placeholders in CommandText, with TxnID last to match the WHERE clause.
                    With commandOracle
                        .Parameters.Clear()


                        If _record.TimeCreated <> "" Then
                            ' Each OracleParameter is built from a name and a value, so its type
                            ' follows the value: DateTime for times and dates, String for text.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_record.TimeCreated)))
                            CommandText = CommandText + "TimeCreated=:TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_record.TimeModified)))
                            CommandText = CommandText + ",TimeModified=:TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _record.EditSequence))
                            CommandText = CommandText + ",EditSequence=:EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            ' TxnNumber goes to Oracle as the parsed text, while the other paths
                            ' pass Int32.Parse of it.
                            .Parameters.Add(New OracleParameter("TxnNumber", _record.TxnNumber))
                            CommandText = CommandText + ",TxnNumber=:TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(_record.TxnDate)))
                            CommandText = CommandText + ",TxnDate=:TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", _record.RefNumber))
                            CommandText = CommandText + ",RefNumber=:RefNumber"
                        End If
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID))
                            CommandText = CommandText + ",FromInvSiteRef_ListID=:FromInvSiteRef_ListID"
                        End If
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName))
                            CommandText = CommandText + ",FromInvSiteRef_FullName=:FromInvSiteRef_FullName"
                        End If
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID))
                            CommandText = CommandText + ",ToInvSiteRef_ListID=:ToInvSiteRef_ListID"
                        End If
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName))
                            CommandText = CommandText + ",ToInvSiteRef_FullName=:ToInvSiteRef_FullName"
                        End If
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID))
                            CommandText = CommandText + ",FromInvSiteLocRef_ListID=:FromInvSiteLocRef_ListID"
                        End If
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName))
                            CommandText = CommandText + ",FromInvSiteLocRef_FullName=:FromInvSiteLocRef_FullName"
                        End If
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID))
                            CommandText = CommandText + ",ToInvSiteLocRef_ListID=:ToInvSiteLocRef_ListID"
                        End If
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName))
                            CommandText = CommandText + ",ToInvSiteLocRef_FullName=:ToInvSiteLocRef_FullName"
                        End If
                        If _record.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", _record.Memo))
                            ' Memo is written unbracketed, with a :Memo placeholder.
                            CommandText = CommandText + ",Memo=:Memo"
                        End If
                        If _record.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", _record.ExternalGUID))
                            CommandText = CommandText + ",ExternalGUID=:ExternalGUID"
                        End If

                        ' The Oracle update fields are written only when non-empty. Unlike the
                        ' Access, SQL Server and MySQL paths, an empty RefNumber, site reference
                        ' or Memo therefore leaves the stored value as it was instead of setting
                        ' it to NULL.

                        If _record.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _record.UserData))
                            CommandText = CommandText + ",UserData=:UserData"
                        End If

                        CommandText = CommandText.Replace("UPDATE transferinventory Set ,", "UPDATE transferinventory Set ")
                        If _record.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", _record.TxnID))
                            CommandText = CommandText + " WHERE TxnID=:TxnID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    fields = ""
                    fieldvalues = ""
                    CommandText = "INSERT INTO transferinventory ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _record.TxnID <> "" Then
                            ' The insert list follows the same column order as the other writers
                            ' and starts with TxnID without a comma.
                            .Parameters.Add(New OracleParameter("TxnID", _record.TxnID))
                            fields = fields + "TxnID"
                            fieldvalues = fieldvalues + ":TxnID"
                        End If

                        If _record.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_record.TimeCreated)))
                            fields = fields + ",TimeCreated"
                            fieldvalues = fieldvalues + ",:TimeCreated"
                        End If
                        If _record.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_record.TimeModified)))
                            fields = fields + ",TimeModified"
                            fieldvalues = fieldvalues + ",:TimeModified"
                        End If
                        If _record.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _record.EditSequence))
                            fields = fields + ",EditSequence"
                            fieldvalues = fieldvalues + ",:EditSequence"
                        End If
                        If _record.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", _record.TxnNumber))
                            fields = fields + ",TxnNumber"
                            fieldvalues = fieldvalues + ",:TxnNumber"
                        End If
                        If _record.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(_record.TxnDate)))
                            fields = fields + ",TxnDate"
                            fieldvalues = fieldvalues + ",:TxnDate"
                        End If
                        If _record.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", _record.RefNumber))
                            fields = fields + ",RefNumber"
                            fieldvalues = fieldvalues + ",:RefNumber"
                        End If
                        If _record.FromInvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_ListID", _record.FromInvSiteRef_ListID))
                            fields = fields + ",FromInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",:FromInvSiteRef_ListID"
                        End If
                        If _record.FromInvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteRef_FullName", _record.FromInvSiteRef_FullName))
                            fields = fields + ",FromInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",:FromInvSiteRef_FullName"
                        End If
                        If _record.ToInvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_ListID", _record.ToInvSiteRef_ListID))
                            fields = fields + ",ToInvSiteRef_ListID"
                            fieldvalues = fieldvalues + ",:ToInvSiteRef_ListID"
                        End If
                        If _record.ToInvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteRef_FullName", _record.ToInvSiteRef_FullName))
                            fields = fields + ",ToInvSiteRef_FullName"
                            fieldvalues = fieldvalues + ",:ToInvSiteRef_FullName"
                        End If
                        If _record.FromInvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", _record.FromInvSiteLocRef_ListID))
                            fields = fields + ",FromInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",:FromInvSiteLocRef_ListID"
                        End If
                        If _record.FromInvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", _record.FromInvSiteLocRef_FullName))
                            fields = fields + ",FromInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",:FromInvSiteLocRef_FullName"
                        End If
                        If _record.ToInvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", _record.ToInvSiteLocRef_ListID))
                            fields = fields + ",ToInvSiteLocRef_ListID"
                            fieldvalues = fieldvalues + ",:ToInvSiteLocRef_ListID"
                        End If
                        If _record.ToInvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", _record.ToInvSiteLocRef_FullName))
                            fields = fields + ",ToInvSiteLocRef_FullName"
                            fieldvalues = fieldvalues + ",:ToInvSiteLocRef_FullName"
                        End If
                        If _record.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", _record.Memo))
                            fields = fields + ",Memo"
                            fieldvalues = fieldvalues + ",:Memo"
                        End If
                        If _record.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", _record.ExternalGUID))
                            fields = fields + ",ExternalGUID"
                            fieldvalues = fieldvalues + ",:ExternalGUID"
                        End If

                        If _record.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _record.UserData))
                            fields = fields + ",UserData"
                            fieldvalues = fieldvalues + ",:UserData"
                        End If

                        ' Example: a record with only TxnID and Memo gives "INSERT INTO
                        ' transferinventory ( TxnID,Memo ) VALUES ( :TxnID,:Memo )".
                        CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = CommandText
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                itemscount2Pop += _record.transferInventoryLineRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            '-----------------------------------------------------------------------------------------------------------
            'Start a loop to send the response to the database. This is for the subtables
            '-----------------------------------------------------------------------------------------------------------
            For Each _record As TransferInventory In _transferInventoryList 'for subtables
                If _record.transferInventoryLineRetList.Count > 0 Then
                    Try

                        '-----------------------------------------------------------------------------
                        ' Check for cancel flag
                        '-----------------------------------------------------------------------------
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        DeleteChildRecordFromDB("transferinventorylineret", _record.TxnID)
                        RaiseEvent ChildTableEvent("TransferInventoryLineRet")
                        RaiseEvent StatusEvent("Sending to database: TransferInventoryLineRet")

                        Dim tempChildRecord As Long = 0
                        For Each _childRecord As TransferInventoryLineRet In _record.transferInventoryLineRetList
                            tempChildRecord = tempChildRecord + 1
                            RaiseEvent ChildRecordEvent(tempChildRecord, itemscount2Pop)
                            'Keep the child records for the table
                            fields = ""
                            fieldvalues = ""
                            CommandText = "INSERT INTO transferinventorylineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If _childRecord.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", _childRecord.TxnLineID))
                                    fields = fields + "TxnLineID"
                                    fieldvalues = fieldvalues + ":TxnLineID"
                                End If
                                If _childRecord.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", _childRecord.ItemRef_ListID))
                                    fields = fields + ",ItemRef_ListID"
                                    fieldvalues = fieldvalues + ",:ItemRef_ListID"
                                End If
                                If _childRecord.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", _childRecord.ItemRef_FullName))
                                    fields = fields + ",ItemRef_FullName"
                                    fieldvalues = fieldvalues + ",:ItemRef_FullName"
                                End If
                                If _childRecord.QuantityTransferred <> "" Then
                                    ' Quantity goes in as a Decimal, as on the other databases.
                                    .Parameters.Add(New OracleParameter("QuantityTransferred", Convert.ToDecimal(_childRecord.QuantityTransferred)))
                                    fields = fields + ",QuantityTransferred"
                                    fieldvalues = fieldvalues + ",:QuantityTransferred"
                                End If
                                If _childRecord.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", _childRecord.SerialNumber))
                                    fields = fields + ",SerialNumber"
                                    fieldvalues = fieldvalues + ",:SerialNumber"
                                End If
                                If _childRecord.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", _childRecord.LotNumber))
                                    fields = fields + ",LotNumber"
                                    fieldvalues = fieldvalues + ",:LotNumber"
                                End If
                                If _childRecord.FromInvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("FromInvSiteLocRef_ListID", _childRecord.FromInvSiteLocRef_ListID))
                                    fields = fields + ",FromInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",:FromInvSiteLocRef_ListID"
                                End If
                                If _childRecord.FromInvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("FromInvSiteLocRef_FullName", _childRecord.FromInvSiteLocRef_FullName))
                                    fields = fields + ",FromInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",:FromInvSiteLocRef_FullName"
                                End If
                                If _childRecord.ToInvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ToInvSiteLocRef_ListID", _childRecord.ToInvSiteLocRef_ListID))
                                    fields = fields + ",ToInvSiteLocRef_ListID"
                                    fieldvalues = fieldvalues + ",:ToInvSiteLocRef_ListID"
                                End If
                                If _childRecord.ToInvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ToInvSiteLocRef_FullName", _childRecord.ToInvSiteLocRef_FullName))
                                    fields = fields + ",ToInvSiteLocRef_FullName"
                                    fieldvalues = fieldvalues + ",:ToInvSiteLocRef_FullName"
                                End If
                                If _childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", _childRecord.PARENT_IDKEY))
                                    fields = fields + ",PARENT_IDKEY"
                                    fieldvalues = fieldvalues + ",:PARENT_IDKEY"
                                End If
                                If _childRecord.SeqNum <> -1 Then
                                    ' SeqNum is passed as text here too.
                                    .Parameters.Add(New OracleParameter("SeqNum", _childRecord.SeqNum.ToString))
                                    fields = fields + ",SeqNum"
                                    fieldvalues = fieldvalues + ",:SeqNum"
                                End If

                                CommandText = CommandText + fields + " ) VALUES ( " + fieldvalues + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = CommandText

                            End With

                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("") 'Call when Update repeat

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _record.TxnID & ". " & CommandText & " " & ex.Message, gMyName)
                        ' The failure is recorded under this table's name, and the next transfer's
                        ' lines are still processed.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                    End Try
                End If

            Next
        End If


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub WalkTransferInventoryQueryRs(_transferInventoryList As List(Of TransferInventory), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel before parsing leaves the list as the caller passed it in, so the caller
            ' writes nothing new.
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no resolver, DTDs and external entities in the response are not fetched.
            xmldoc.XmlResolver = Nothing
            ' An explicit response is parsed when given; otherwise the shared gResponse from the
            ' last request is parsed.
            If _Response <> "" Then
                ' LoadXml throws on text that is not well-formed XML. The catch below logs it, and
                ' the list stays as it was.
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' Add and modify replies wrap their record in a different element from a query reply,
            ' so the two flags choose which element to look for.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("TransferInventoryAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("TransferInventoryModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("TransferInventoryQueryRs")
            End If
            ' A reply without the expected element adds nothing and raises no error.
            If nodelist.Count > 0 Then
                'get the count of the response from QuickBooks
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call, not from this node. A
                ' non-numeric value throws and is logged below.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative status leaves the list unchanged.
                    Exit Sub
                End If
                Dim ListTransferInventoryRet As XmlNodeList
                Dim rCtr As Integer
                ' The leading // searches the whole document, not only below gResponseNode, so
                ' every TransferInventoryRet in the response is taken.
                ListTransferInventoryRet = gResponseNode.SelectNodes("//TransferInventoryRet")
                ' Records are parsed in document order and appended in that order, which is the
                ' order the writers use.
                For rCtr = 0 To ListTransferInventoryRet.Count - 1
                    If gCancel Then Exit Sub
                    Dim TransferInventoryRetNode As XmlNode = ListTransferInventoryRet.Item(rCtr)
                    ' WalkTransferInventoryRet catches its own errors, so one bad record does not
                    ' stop the others in the same response.
                    WalkTransferInventoryRet(TransferInventoryRetNode, _transferInventoryList)
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing TransferInventory Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransferInventoryQueryRs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Turns one TransferInventoryRet into a TransferInventory with its lines. A missing element
    ''' leaves its property unchanged. The record is added only at the end, so an error part-way
    ''' drops the whole transfer and its lines.
    ''' </summary>
    Private Sub WalkTransferInventoryRet(ByVal TransferInventoryRet As XmlNode, _transferInventoryList As List(Of TransferInventory))
        ' The record is created before the Try. It is added to the list only when parsing reaches
        ' the end without error.
        Dim tempTransferInventory As New TransferInventory

        Try
            If gCancel Then Exit Sub
            ' A Nothing node adds nothing to the list.
            If TransferInventoryRet Is Nothing Then
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------------------------------
            'Parse the Response into TransferInventory
            '-----------------------------------------------------------------------------------------------------------------
            With tempTransferInventory

                ' The "./" paths look only at direct children of this TransferInventoryRet.
                ' Elements inside its lines, which reuse names such as
                ' FromInventorySiteLocationRef, are not taken as the transfer's own.
                If TransferInventoryRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    .TxnID = TransferInventoryRet.SelectSingleNode("./TxnID").InnerText
                End If
                If TransferInventoryRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Times pass through DateTimeFromQBToDB before they are stored. The writers
                    ' later turn the result back into a DateTime with Convert.ToDateTime.
                    .TimeCreated = DateTimeFromQBToDB(TransferInventoryRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If TransferInventoryRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(TransferInventoryRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If TransferInventoryRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = TransferInventoryRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If TransferInventoryRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then
                    ' TxnNumber stays text here and is converted only when it is written.
                    .TxnNumber = TransferInventoryRet.SelectSingleNode("./TxnNumber").InnerText
                End If
                If TransferInventoryRet.SelectSingleNode("./TxnDate") IsNot Nothing Then
                    .TxnDate = DateTimeFromQBToDB(TransferInventoryRet.SelectSingleNode("./TxnDate").InnerText)
                End If
                If TransferInventoryRet.SelectSingleNode("./RefNumber") IsNot Nothing Then
                    .RefNumber = TransferInventoryRet.SelectSingleNode("./RefNumber").InnerText
                End If
                ' A reference is read only when its element is present. Its ListID and FullName
                ' are then read separately, and either one may be missing.
                If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/ListID") IsNot Nothing Then
                        .FromInvSiteRef_ListID = TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/ListID").InnerText
                    End If
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/FullName") IsNot Nothing Then
                        .FromInvSiteRef_FullName = TransferInventoryRet.SelectSingleNode("./FromInventorySiteRef/FullName").InnerText
                    End If
                End If
                If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/ListID") IsNot Nothing Then
                        .ToInvSiteRef_ListID = TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/ListID").InnerText
                    End If
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/FullName") IsNot Nothing Then
                        .ToInvSiteRef_FullName = TransferInventoryRet.SelectSingleNode("./ToInventorySiteRef/FullName").InnerText
                    End If
                End If
                If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID") IsNot Nothing Then
                        .FromInvSiteLocRef_ListID = TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/ListID").InnerText
                    End If
                    If TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName") IsNot Nothing Then
                        .FromInvSiteLocRef_FullName = TransferInventoryRet.SelectSingleNode("./FromInventorySiteLocationRef/FullName").InnerText
                    End If
                End If
                If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef") IsNot Nothing Then
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID") IsNot Nothing Then
                        .ToInvSiteLocRef_ListID = TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/ListID").InnerText
                    End If
                    If TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName") IsNot Nothing Then
                        .ToInvSiteLocRef_FullName = TransferInventoryRet.SelectSingleNode("./ToInventorySiteLocationRef/FullName").InnerText
                    End If
                End If
                If TransferInventoryRet.SelectSingleNode("./Memo") IsNot Nothing Then
                    .Memo = TransferInventoryRet.SelectSingleNode("./Memo").InnerText
                End If
                If TransferInventoryRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    .ExternalGUID = TransferInventoryRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' Only direct children are taken, so each transfer gets only its own lines.
                Dim ListTransferInventoryLineRet As XmlNodeList = TransferInventoryRet.SelectNodes("./TransferInventoryLineRet")
                If ListTransferInventoryLineRet IsNot Nothing Then
                    Dim rCtr As Integer = 0
                    Dim tempTransactionLineRet As TransferInventoryLineRet
                    For rCtr = 0 To ListTransferInventoryLineRet.Count - 1
                        ' A new line object is made for every node, so lines never share field
                        ' values.
                        tempTransactionLineRet = New TransferInventoryLineRet
                        Dim TransactionLineRetNode As XmlNode = ListTransferInventoryLineRet.Item(rCtr)
                        With tempTransactionLineRet
                            If TransactionLineRetNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = TransactionLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If TransactionLineRetNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If TransactionLineRetNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                                    .ItemRef_ListID = TransactionLineRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If
                                If TransactionLineRetNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                                    .ItemRef_FullName = TransactionLineRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If
                            If TransactionLineRetNode.SelectSingleNode("./QuantityTransferred") IsNot Nothing Then
                                ' Quantity is kept as text. The writers convert it to Decimal.
                                .QuantityTransferred = TransactionLineRetNode.SelectSingleNode("./QuantityTransferred").InnerText
                            End If
                            If TransactionLineRetNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then
                                .SerialNumber = TransactionLineRetNode.SelectSingleNode("./SerialNumber").InnerText
                            End If
                            If TransactionLineRetNode.SelectSingleNode("./LotNumber") IsNot Nothing Then
                                .LotNumber = TransactionLineRetNode.SelectSingleNode("./LotNumber").InnerText
                            End If
                            ' The line's location paths are relative to the line node, so they
                            ' read the line's own location and not the transfer's.
                            If TransactionLineRetNode.SelectSingleNode("./FromInventorySiteLocationRef") IsNot Nothing Then
                                If TransactionLineRetNode.SelectSingleNode("./FromInventorySiteLocationRef/ListID") IsNot Nothing Then
                                    .FromInvSiteLocRef_ListID = TransactionLineRetNode.SelectSingleNode("./FromInventorySiteLocationRef/ListID").InnerText
                                End If
                                If TransactionLineRetNode.SelectSingleNode("./FromInventorySiteLocationRef/FullName") IsNot Nothing Then
                                    .FromInvSiteLocRef_FullName = TransactionLineRetNode.SelectSingleNode("./FromInventorySiteLocationRef/FullName").InnerText
                                End If
                            End If
                            If TransactionLineRetNode.SelectSingleNode("./ToInventorySiteLocationRef") IsNot Nothing Then
                                If TransactionLineRetNode.SelectSingleNode("./ToInventorySiteLocationRef/ListID") IsNot Nothing Then
                                    .ToInvSiteLocRef_ListID = TransactionLineRetNode.SelectSingleNode("./ToInventorySiteLocationRef/ListID").InnerText
                                End If
                                If TransactionLineRetNode.SelectSingleNode("./ToInventorySiteLocationRef/FullName") IsNot Nothing Then
                                    .ToInvSiteLocRef_FullName = TransactionLineRetNode.SelectSingleNode("./ToInventorySiteLocationRef/FullName").InnerText
                                End If
                            End If
                        End With
                        ' Each line's parent key is the TxnID parsed above, and SeqNum is its
                        ' 1-based position in the response; the first line gets 1.
                        tempTransactionLineRet.PARENT_IDKEY = tempTransferInventory.TxnID
                        tempTransactionLineRet.SeqNum = rCtr + 1
                        tempTransferInventory.transferInventoryLineRetList.Add(tempTransactionLineRet)
                    Next
                End If
            End With

            '-----------------------------------------------------------------------------------------------------------------
            'Add the record to the list
            '-----------------------------------------------------------------------------------------------------------------
            _transferInventoryList.Add(tempTransferInventory)
        Catch ex As Exception
            ' The log line carries only the exception text. NewError adds the method name under
            ' this table's name.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransferInventoryRet", ex.Message)
        End Try

    End Sub

End Class
