' Copies QuickBooks time-tracking transactions into a database table and sends database-side
' changes back to QuickBooks. Reading follows one route: a QuickBooks request, then GetAttributes
' to load the status globals, then WalkTimeTrackingQueryRs to turn the qbXML reply into
' TimeTracking objects, then SendResponseToDatabase, which picks the Access, SQL Server/Azure,
' MySQL or Oracle upsert writer. Large loads are split by date window or by iterator page, and one
' variant fetches on a background thread that passes parsed pages through a locked queue. UpdateQB
' routes pending database rows by their Operation value to add, modify, delete or refresh calls.
' These steps share module-level globals for replies, status, counters and cancel, so call order
' matters.
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.IO

Imports Enumerations

''' <summary>
''' Besides the lists, queues and counter declared here, the class keeps its state in outside
''' globals such as gResponse, gStatusCode, gRetCount, gtotalRecord, gRowsAdded and gCancel. Two
''' instances run at the same time would therefore share and overwrite the same reply, status and
''' progress values.
''' </summary>
Public Class TimeTrackings
    ''' <summary>
    ''' Working list for the batch being parsed and written. Populate, the paging methods,
    ''' RefreshRecords, AddRecords and ModRecords each assign a new list before filling it, so
    ''' records from an earlier batch are not written a second time.
    ''' </summary>
    Public timeTrackingList As New List(Of TimeTracking)
    ''' <summary>
    ''' Rows read from the database by UpdateQB. Refresh rows come first, then update, add and
    ''' delete rows, in the order the four readers return them. Each object's Operation text decides
    ''' what is sent to QuickBooks.
    ''' </summary>
    Public timeTrackingListToUpd As New List(Of TimeTracking)
    ''' <summary>
    ''' Passed to every QuickBooks request and trace helper, and used as the table label in NewError
    ''' records.
    ''' </summary>
    Public Const TableNameQB As String = "TimeTracking"
    ''' <summary>
    ''' Handed to the table-creation, delete and operation-field helpers. The SQL text in the four
    ''' writers spells out timetracking literally, so changing this constant does not change the
    ''' table those writers query and write.
    ''' </summary>
    Public Const TableNameDB As String = "timetracking"
    ''' <summary>
    ''' Passed together with TableNameQB to each QuickBooks request helper.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.TimeTracking

    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' Records received so far in a paged fetch, compared with gtotalRecord to decide when paging
    ''' stops. The paging methods reset it to zero; GetRecordsFromQb sets it from the first page,
    ''' and both it and PopulateBlock add each later page's count.
    ''' </summary>
    Private mRecordCount As Integer = 0

    ''' <summary>
    ''' StatusEvent carries progress text. RecordEvent carries a done count and a total: rows added
    ''' plus updated during loads, or the per-operation counters during UpdateQB. CancelEvent is
    ''' raised when a gCancel check stops the work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    ''' <summary>
    ''' Raw qbXML pages on their way from the background fetch to the parser. GetRecordsFromQb
    ''' enqueues each page and dequeues it right after tracing it, and it pauses while more than ten
    ''' are held.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed pages handed from the GetRecordsFromQb thread to the writing loop in
    ''' PopulateBlockMultiThreat. Both sides lock on this queue object around Enqueue and Dequeue.
    ''' The Count checks made outside the lock only decide whether to look again.
    ''' </summary>
    Private mTimeTrackingParsedQueue As New Queue(Of List(Of TimeTracking))

    ''' <summary>
    ''' Loads the whole time-tracking table. The path is chosen in this order: date windows when
    ''' NumberOfDayInChunk is positive; paged fetching when QuickBooks reports more records than
    ''' AmountRecordsPerQuery; otherwise one request for everything. Returns False on cancel, an
    ''' empty reply, a -1 status, a failed connection or an exception. Returns True after a write,
    ''' after the no-match message, and also for any other status, which is only logged.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating TimeTracking Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating TimeTracking Table.")
            gRecordSent = 0
            ' A new list, so a second Populate on the same instance starts from nothing.
            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is set outside this class and polled between each QuickBooks call and each
            ' write. A cancel takes effect at the next check; it does not interrupt a request
            ' already in progress.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Date windows are tested before the record count, so a task with NumberOfDayInChunk
            ' above zero never calls GetRecordCount. The count query and the paging decision apply
            ' only to tasks without date windows.
            If gTask.NumberOfDayInChunk > 0 Then
                Return (PopulateBlockDateInChunk())
            End If
            ' GetRecordCount leaves its answer as text in gRetCount.
            GetRecordCount(TableNameQB, EnumTableName)
            ' TryParse writes straight into gtotalRecord and sets it to 0 when the text is not a
            ' number. The paging test then fails and the run takes the single-request path below.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                ' The test is strictly greater. With AmountRecordsPerQuery at 1000, a count of
                ' 1000 is still fetched in one request, while 1001 goes to paging.
                ' gPopulateMultiThreading then chooses between the background-thread pager and the
                ' single-thread pager.
                If gtotalRecord > gTask.AmountRecordsPerQuery Then
                    If gPopulateMultiThreading Then
                        Return (PopulateBlockMultiThreat())
                    Else
                        Return (PopulateBlock())
                    End If
                End If
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Sends the full query for this table. The reply text is left in gResponse, where the
            ' checks and the parser below read it.
            SendRequestToQB(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' An empty reply means no qbXML came back. gStatusMessage is logged as the reason and
            ' nothing is written.
            If gResponse = "" Then
                glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName, False)
                Return (False)
            End If

            ' GetAttributes runs before the status checks, so they test this reply and not values
            ' left by an earlier request.
            GetAttributes(TableNameQB)

            '### Handle an "Error" QBXML status
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName, False)
                Return (False)
            End If

            '### Handle an "OK" QBXML status
            If gStatusCode = "0" Then
                ' The raw reply is traced before parsing, so a reply that fails to parse is still
                ' on record.
                TracePopulateSave(TableNameQB)
                ' No response string is passed, so the parser reads gResponse.
                WalkTimeTrackingQueryRs(timeTrackingList)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                ' Table preparation applies only in delete mode when gTableHasRecords is False.
                ' The table is recreated when gCreateTablesFromScratch is set; otherwise its rows
                ' are deleted. In any other mode the existing rows stay, and the writers update or
                ' insert over them. On this path preparation follows a successful QuickBooks
                ' reply, so a failed query returns before the table is touched.
                If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                Else
                    If gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                End If

                ' The writers use the shared connection globals, so the connection must be open
                ' before SendResponseToDatabase. On failure CancelEvent is raised as well as the
                ' error being logged.
                If OpenDatabaseConnection() = False Then
                    glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                ' The RecordEvent total becomes the number of parsed records. Progress is reported
                ' as gRowsAdded + gRowsUpdated against it, and those two counters are not reset
                ' here. Example: 250 parsed records give a total of 250.
                gtotalRecord = timeTrackingList.Count
                gRecordSent = 0
                SendResponseToDatabase(timeTrackingList)
                Return (True)
            End If

            ' An exact text match on QuickBooks' no-match message. An empty or unsupported table
            ' counts as success because there is nothing to load.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "TimeTracking is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return (True)
            End If

            ' Any other status, such as a warning code, is logged and still returns True without
            ' writing anything.
            glog.LogEntry(gWarning, "Could not populate TimeTracking Table. " & gStatusMessage, gMyName, False)
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating TimeTracking  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Loads the table in date windows of NumberOfDayInChunk + 1 days, starting at the task's
    ''' FromDate. The table is prepared and the connection opened before the first request. Each
    ''' window is then queried, parsed and written before the next one starts. A -1 status in any
    ''' window ends the load with False, and rows written by earlier windows stay in the table.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Here table preparation happens before any QuickBooks request, unlike the
            ' single-request path of Populate. A window that fails later leaves the table prepared
            ' and holding only the windows already written.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating TimeTracking Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return (False)
            End If
            Dim vDateMacro As qbReportDateMacro
            Dim vFromDate As String
            Dim vToDate As String
            Dim vToDateInChunk As String
            Dim vNumberOfDayInChunk As Long
            vToDateInChunk = ""
            vNumberOfDayInChunk = gTask.NumberOfDayInChunk
            vDateMacro = gTask.DateMacro
            vFromDate = gTask.FromDate
            vToDate = gTask.ToDate
            ' For macros other than All and Custom, FromDataMacroToDateRange is given both date
            ' strings to fill in from the macro. All and Custom use the dates stored on the task.
            ' If a date string cannot be parsed later, DateTime.Parse throws and the catch returns
            ' False.
            If vDateMacro <> qbReportDateMacro.All And vDateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(vDateMacro, vFromDate, vToDate)
            End If
            Do
                ' A fresh list per window, so each window writes only its own records.
                timeTrackingList = New List(Of TimeTracking)
                ' Cleared before each request, so no earlier window's reply text is still in place
                ' when this window is sent.
                gResponse = ""
                ' Window end equals window start plus NumberOfDayInChunk days, formatted by
                ' QBFormatDate. Example: a start on day 1 with 30 days ends on day 31.
                ' DateTime.Parse reads the stored strings with the current culture's date format.
                vToDateInChunk = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, vNumberOfDayInChunk, DateTime.Parse(vFromDate)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, vFromDate, vToDateInChunk, vToDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                GetAttributes(TableNameQB)
                ' A failed window ("-1") ends the populate with a log entry. Any other status but
                ' "0" is skipped without one, and the loop continues with the next window.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkTimeTrackingQueryRs(timeTrackingList)
                    ' gtotalRecord is set before this window is written, to the rows added and
                    ' updated so far. RecordEvent totals during a window therefore reflect earlier
                    ' writes, not the size of this window. A window with no records leaves the
                    ' value unchanged.
                    If timeTrackingList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    ' A window with no records still calls the dispatcher; the writers loop over
                    ' nothing.
                    SendResponseToDatabase(timeTrackingList)
                End If

                ' Example: with ToDate on day 45 and 30-day windows, the requests cover days 1–31
                ' and 32–45, then the loop stops. The last request stops at ToDate. If
                ' ToDate is before FromDate, one window still runs because the test sits at the
                ' bottom of the loop.
                If DateTime.Parse(vToDateInChunk) >= DateTime.Parse(vToDate) Then
                    Exit Do
                Else
                    ' The next window starts the day after the previous one ended. Example: day 31
                    ' ends one window and day 32 starts the next, so windows do not overlap.
                    vFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(vToDateInChunk)).ToString)
                End If
            Loop
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkTimeTracking  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Paged load on two threads. GetRecordsFromQb fetches and parses pages in the background while
    ''' this loop writes each parsed page as soon as it appears in the queue. The function is
    ''' declared without a return type, so it returns an Object holding the Boolean, and Populate
    ''' converts it when returning it from its Boolean function.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' A countdown that starts at the record count GetRecordCount reported and drops by one
        ' page size for each page written. It feeds the second exit test below.
        Dim vRecordSent As Integer = gtotalRecord
        Try
            ' New queues, so nothing left from an earlier run on this instance is written again.
            mResponseQueue = New Queue(Of String)
            mTimeTrackingParsedQueue = New Queue(Of List(Of TimeTracking))
            mRecordCount = 0
            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Table preparation runs before the fetch thread starts and before any page exists, as
            ' in PopulateBlockDateInChunk. It therefore happens even when the fetch later fails.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            ' Starts the fetcher. The local is named gThread but belongs to this call only. It is
            ' the handle used below to check IsAlive and to abort.
            Dim gThread As New Threading.Thread(AddressOf GetRecordsFromQb)
            gThread.Start()
            ' The connection is opened while the first page may already be coming back from
            ' QuickBooks.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return (False)
            End If

            ' Polls the queue. When no page is ready the loop goes round again at once, without
            ' sleeping, until a page arrives, the fetcher ends or gCancel is set.
            Do
                If gCancel = True Then
                    ' On .NET Framework, Thread.Abort raises a ThreadAbortException inside
                    ' GetRecordsFromQb. That method's catch recognises it by its message and
                    ' returns without logging an error.
                    gThread.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' Once the background thread has ended and its last page is taken, the loop ends.
                If Not gThread.IsAlive AndAlso mTimeTrackingParsedQueue.Count = 0 Then Exit Do
                If mTimeTrackingParsedQueue.Count = 0 Then
                    ' Continue Do goes back to the cancel check at the top, so a cancel is seen
                    ' even while the loop is waiting for the first page.
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    gThread.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' Example: 2500 records with 1000 per page count down through 1500 and 500 to -500
                ' after the third page.
                vRecordSent = vRecordSent - gTask.AmountRecordsPerQuery

                ' Dequeue takes the same lock the fetcher holds for Enqueue. The page is written
                ' outside the lock, so the fetcher can queue the next page during the write.
                SyncLock mTimeTrackingParsedQueue
                    timeTrackingList = mTimeTrackingParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(timeTrackingList)
                timeTrackingList = New List(Of TimeTracking)
                ' The second exit test, reached after a write, needs the countdown used up, the
                ' fetcher finished and nothing left queued. While the countdown is still positive,
                ' the test at the top of the loop ends the loop on a later pass once the thread
                ' has ended and the queue is empty.
                If vRecordSent <= 0 AndAlso Not gThread.IsAlive AndAlso mTimeTrackingParsedQueue.Count = 0 Then
                    Exit Do
                End If
            Loop
            ' True is returned even if the fetcher stopped on an error. GetRecordsFromQb logs its
            ' own errors, and this loop only sees that the thread is no longer alive.
            Return (True)

        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat TimeTracking  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' This catch also calls TraceErrorSave, which the other populate paths do not call.
            TraceErrorSave(TableNameQB)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Background fetcher for PopulateBlockMultiThreat. It starts a QuickBooks iterator, then keeps
    ''' asking for the next page with gIteratorID until the received count reaches the total or a
    ''' page is empty, parsing each page and queueing the list for the writer. It writes gResponse,
    ''' gRetCount, gtotalRecord and mRecordCount while the writing thread runs. On cancel it returns
    ''' without raising CancelEvent, because the writing loop raises it.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim timeTrackingList1 As New List(Of TimeTracking)
        Try
            ' True starts a new iterator. The first page's count and the number still remaining
            ' arrive as text in gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            mResponseQueue.Enqueue(gResponse)
            ' Total = first page + remaining. Example: 1000 returned with 1500 remaining gives
            ' 2500. This replaces the figure from GetRecordCount, so RecordEvent totals from here
            ' on follow the iterator.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek traces the same page text that the next line dequeues and parses, so the trace
            ' holds exactly the page that is parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkTimeTrackingQueryRs(timeTrackingList1, mResponseQueue.Dequeue)
            SyncLock mTimeTrackingParsedQueue
                mTimeTrackingParsedQueue.Enqueue(timeTrackingList1)
            End SyncLock

            ' A new list after queueing, because the writing thread now owns the queued list.
            ' Reusing it would add the next page's records to a list that may be in the middle of
            ' being written.
            timeTrackingList1 = New List(Of TimeTracking)
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' On cancel the thread returns quietly. The writing loop sees gCancel itself and
            ' raises CancelEvent.
            If gCancel = True Then
                Return
            End If
            ' Each page adds its returned count, and a page that comes back empty ends the fetch.
            ' A gRetCount that fails to parse throws, and the catch ends the fetch.
            Do While mRecordCount < gtotalRecord
                If gCancel = True Then
                    Return
                End If
                ' Pauses in 100 ms steps while more than ten raw pages are held before requesting
                ' another.
                Do While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                Loop

                ' Continues the iterator started above; gIteratorID identifies it to QuickBooks.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' Each page gets its own list, for the same reason as the first.
                timeTrackingList1 = New List(Of TimeTracking)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkTimeTrackingQueryRs(timeTrackingList1, mResponseQueue.Dequeue)
                SyncLock mTimeTrackingParsedQueue
                    mTimeTrackingParsedQueue.Enqueue(timeTrackingList1)
                End SyncLock
                ' The count is added after the page is queued, so a final empty page is still
                ' queued as an empty list, which the writer passes through, before the loop exits.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
            Loop
        Catch ex As Exception
            ' An abort from the writing loop, and any failure after cancel, return quietly;
            ' anything else is logged and recorded. The abort test compares the exception's
            ' message text.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb TimeTracking  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Single-thread paged load. The first iterator page is fetched and parsed before the table is
    ''' prepared. After that, each page is written before the next one is requested. Paging stops
    ''' when the received count reaches the first page's gRetCount plus gIteratorRemainingCount, or
    ''' when a page returns zero records.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Starts the iterator. The first page is left in gResponse, and its counts in
            ' gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' No GetAttributes call sits between the request and this parse. The status the parser
            ' tests is whatever gStatusCode was last set to.
            WalkTimeTrackingQueryRs(timeTrackingList)
            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            ' Preparation comes after the first page is fetched and parsed but before anything is
            ' written, so a cancel up to this point leaves the table as it was.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If


            ' The connection opens just before the first write; the later pages reuse it.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating TimeTracking Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return (False)
            End If

            SendResponseToDatabase(timeTrackingList)
            ' The total is computed after the first page is written. RecordEvent during that first
            ' write therefore reports against the count Populate got from GetRecordCount. A
            ' non-numeric count throws here, and the catch returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count, not the reply text.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Ends once the received count reaches or passes the total, or when a page comes back
            ' empty. Example: 1000 + 1000 + 200 = 2200 stops after the third page.
            Do Until mRecordCount >= gtotalRecord
                timeTrackingList = New List(Of TimeTracking)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' Requests the next page of the same iterator.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' The count is added before the empty-page test, so a page with zero records ends
                ' the loop without parsing or writing.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
                WalkTimeTrackingQueryRs(timeTrackingList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                SendResponseToDatabase(timeTrackingList)
                ' After each write the running received count is traced again.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block TimeTracking  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Incremental refresh. It optionally applies QuickBooks deletions first, then asks
    ''' SendRequestToQB_RefreshOperation for changed records and writes them. This method neither
    ''' prepares the table nor calls OpenDatabaseConnection; the writers use whatever connection the
    ''' globals already hold. Returns True only after records are written, and unlike Populate it
    ''' returns False for a no-match reply.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing TimeTracking Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing TimeTracking Table.")
            gRecordSent = 0
            timeTrackingList = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            ' Deletions are handled before changed records are fetched. Errors inside
            ' HandlesDeletedTxnFromQB are logged there and do not stop the refresh.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If

            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' An empty reply ends the refresh with the status message logged as the cause.
            If gResponse = "" Then
                glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName, False)
                Return (False)
            End If

            GetAttributes(TableNameQB)

            '### Handle an "Error" QBXML status
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "TimeTracking: " & gStatusMessage, gMyName, False)
                Return (False)
            End If

            '### Handle an "OK" QBXML status
            If gStatusCode = "0" Then
                ' The reply is traced as a refresh, not as a populate.
                TraceRefreshSave(TableNameQB)
                WalkTimeTrackingQueryRs(timeTrackingList)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                ' The progress total is the number of changed records parsed from this reply.
                gtotalRecord = timeTrackingList.Count
                gRecordSent = 0
                SendResponseToDatabase(timeTrackingList)
                Return (True)
            End If


            ' Two texts count as nothing changed: the bare QuickBooks message and the same message
            ' prefixed with the table name. Both are logged as information and still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "TimeTracking table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return (False)
            Else
                If gStatusMessage = "TimeTracking table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return (False)
                End If
            End If

            ' Any other status that is neither 0 nor -1 is logged as an error and returns False.
            glog.LogEntry(gError, "Error Refreshing TimeTracking table. " & gStatusMessage, gMyName, False)
            Return (False)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing TimeTracking table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Fetches transactions deleted in QuickBooks and mirrors them in the database.
    ''' GetAttributesTxnDeleted reads the reply status, and WalkTxnDeletedRetQueryRs runs before
    ''' gTxnDeletedRetList is iterated. Two independent flags decide what follows. One removes the
    ''' matching rows from this table and from the transaction table; the other sends each deletion
    ''' record through SendTxnDeletedRecordsToDatabase. Both can run for the same list.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            ' The reply to this deleted-transaction query is read with GetAttributesTxnDeleted,
            ' not GetAttributes.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' vDeleted starts True and is passed to both delete calls. When it is True
                    ' after them, the deletion is logged with the record's PrintData.
                    Dim vDeleted As Boolean = True
                    For Each lTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        DeleteTxnRecordFromDB(TableNameDB, lTxnDeletedRet.TxnID, vDeleted)
                        ' The same TxnID is also removed from the table named transaction.
                        DeleteTxnRecordFromDB("transaction", lTxnDeletedRet.TxnID, vDeleted)
                        If vDeleted Then
                            glog.LogEntry(gInfo, lTxnDeletedRet.PrintData, "TxnDeleted", False)
                        End If
                    Next
                End If
                ' This runs whether or not the rows were deleted above, so a deletion can be both
                ' removed and recorded.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each lTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(lTxnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB TimeTracking table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Routes a parsed list to the writer for the configured database. Azure shares the SQL Server
    ''' writer, which uses SqlClient. A DbType with no case here writes nothing and logs nothing.
    ''' Each writer catches failures record by record, so this catch only sees errors raised outside
    ''' their loops.
    ''' </summary>
    Private Sub SendResponseToDatabase(_timeTrackingList As List(Of TimeTracking))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_timeTrackingList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_timeTrackingList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_timeTrackingList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_timeTrackingList)
                Case DatabaseType.Oracle
                    OraclePopulate(_timeTrackingList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending TimeTracking Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each record into the Access table through OleDb. A COUNT by TxnID decides between
    ''' UPDATE and INSERT, and the SQL text is built from the fields that carry values. A failure on
    ''' one record is logged with its TxnID and the SQL text built so far, recorded through
    ''' NewError, and the loop moves on to the next record. A cancel stops the loop and leaves later
    ''' records unwritten.
    ''' </summary>
    Private Sub AccessPopulate(_timeTrackingList As List(Of TimeTracking))
        Dim strSQL As String = ""
        Dim sSQLString As String = ""
        Dim sSQLFields As String = ""
        Dim sSQLValues As String = ""
        ' Declared once outside the loop and set to 0 only here. The existence check below depends
        ' on globals this loop does not assign, so within one call either every record is checked
        ' or none is. When none is, tempcount stays 0 and every record goes to INSERT.
        Dim tempcount As Object = 0

        For Each lTimeTracking As TimeTracking In _timeTrackingList

            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                sSQLString = ""
                RaiseEvent StatusEvent("Sending to database: TimeTracking")

                ' Existence is checked when user-data support is on, when gAppendData is empty, or
                ' when the table already had rows. In delete mode with gTableHasRecords False the
                ' lookup is skipped and records are inserted directly.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    strSQL = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                    ' commandAccess and oConnAccess are shared module-level objects. Each record
                    ' gets one new command for the count and another for the write.
                    commandAccess = New OleDbCommand(strSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                    tempcount = commandAccess.ExecuteScalar()
                End If
                ' tempcount is an Object holding whatever ExecuteScalar returned, so the
                ' comparison with 0 is resolved at run time.
                If tempcount > 0 Then

                    ' The SET list is built field by field. Timestamps, EditSequence, TxnNumber,
                    ' TxnDate, Rate, IsBillable, IsBilled, ExternalGUID and UserData are set only
                    ' when non-empty, so an empty value keeps the stored column. The reference
                    ' fields, Duration, Notes and BillableStatus are always set, to DBNull when
                    ' empty, so a value cleared in QuickBooks is cleared in the table.
                    sSQLString = "UPDATE timetracking Set "
                    ' OleDb binds parameters by position, not by name, so each AddWithValue must
                    ' come in the same order as its @ placeholder in the text. TxnID is added last
                    ' because its placeholder sits in the WHERE clause at the end.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If lTimeTracking.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Integer.Parse, Convert.ToDecimal and
                            ' Convert.ToBoolean throw on text they cannot read. The record is then
                            ' skipped by the catch at the end of the loop.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLString &= "TimeCreated=@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLString &= ",TimeModified=@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLString &= ",EditSequence=@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLString &= ",TxnNumber=@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLString &= ",TxnDate=@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                        Else
                            ' DBNull is sent for an empty reference value, so the column becomes
                            ' NULL rather than an empty string.
                            .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_ListID=@EntityRef_ListID"
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_FullName=@EntityRef_FullName"
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLString &= ",Rate=@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            ' Duration is stored as the text QuickBooks sent, without conversion.
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                        Else
                            .Parameters.AddWithValue("@Duration", Convert.DBNull)
                        End If
                        sSQLString &= ",Duration=@Duration"
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_ListID=@ClassRef_ListID"
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_FullName=@ClassRef_FullName"
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sSQLString &= ",Notes=@Notes"
                        If lTimeTracking.IsBillable <> "" Then
                            ' QuickBooks booleans arrive as text such as true or false, which
                            ' Convert.ToBoolean turns into Boolean values. Any other text throws
                            ' and skips the record.
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLString &= ",IsBillable=@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLString &= ",IsBilled=@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        sSQLString &= ",BillableStatus=@BillableStatus"

                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLString &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLString &= ",UserData=@UserData"
                        End If
                        ' Removes the comma left at the front when TimeCreated is empty. Example:
                        ' UPDATE timetracking Set ,TimeModified=@TimeModified becomes UPDATE
                        ' timetracking Set TimeModified=@TimeModified.
                        sSQLString = sSQLString.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLString &= " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    ' The counter rises only after the statement runs without error. A failed
                    ' statement goes to the catch and is not counted.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sSQLFields = ""
                    sSQLValues = ""
                    sSQLString = "INSERT INTO timetracking ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID goes first with no leading comma, and each later field adds its
                        ' own comma before its name and placeholder, so the two lists stay
                        ' aligned. Empty fields are left out entirely, so their columns take the
                        ' table's default.
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLFields &= "TxnID"
                            sSQLValues &= "@TxnID"
                        End If
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLFields &= ",TimeCreated"
                            sSQLValues &= ",@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLFields &= ",TimeModified"
                            sSQLValues &= ",@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLFields &= ",EditSequence"
                            sSQLValues &= ",@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLFields &= ",TxnNumber"
                            sSQLValues &= ",@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLFields &= ",TxnDate"
                            sSQLValues &= ",@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                            sSQLFields &= ",EntityRef_ListID"
                            sSQLValues &= ",@EntityRef_ListID"
                        End If
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                            sSQLFields &= ",EntityRef_FullName"
                            sSQLValues &= ",@EntityRef_FullName"
                        End If
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                            sSQLFields &= ",CustomerRef_ListID"
                            sSQLValues &= ",@CustomerRef_ListID"
                        End If
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                            sSQLFields &= ",CustomerRef_FullName"
                            sSQLValues &= ",@CustomerRef_FullName"
                        End If
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                            sSQLFields &= ",ItemServiceRef_ListID"
                            sSQLValues &= ",@ItemServiceRef_ListID"
                        End If
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                            sSQLFields &= ",ItemServiceRef_FullName"
                            sSQLValues &= ",@ItemServiceRef_FullName"
                        End If
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLFields &= ",Rate"
                            sSQLValues &= ",@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                            sSQLFields &= ",Duration"
                            sSQLValues &= ",@Duration"
                        End If
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                            sSQLFields &= ",ClassRef_ListID"
                            sSQLValues &= ",@ClassRef_ListID"
                        End If
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                            sSQLFields &= ",ClassRef_FullName"
                            sSQLValues &= ",@ClassRef_FullName"
                        End If
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                            sSQLFields &= ",PayrollItemWageRef_ListID"
                            sSQLValues &= ",@PayrollItemWageRef_ListID"
                        End If
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                            sSQLFields &= ",PayrollItemWageRef_FullName"
                            sSQLValues &= ",@PayrollItemWageRef_FullName"
                        End If
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                            sSQLFields &= ",Notes"
                            sSQLValues &= ",@Notes"
                        End If
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLFields &= ",IsBillable"
                            sSQLValues &= ",@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLFields &= ",IsBilled"
                            sSQLValues &= ",@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                            sSQLFields &= ",BillableStatus"
                            sSQLValues &= ",@BillableStatus"
                        End If
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLFields &= ",ExternalGUID"
                            sSQLValues &= ",@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLFields &= ",UserData"
                            sSQLValues &= ",@UserData"
                        End If

                        ' Example with only TxnID, TxnDate and Rate set: INSERT INTO timetracking
                        ' ( TxnID,TxnDate,Rate ) VALUES ( @TxnID,@TxnDate,@Rate ).
                        sSQLString &= sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress is rows added plus rows updated, against the gtotalRecord set by the
                ' populate path that called in.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log line includes the SQL text built so far, which shows how far the
                ' statement got before the failure.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & lTimeTracking.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same upsert as AccessPopulate, run through SqlClient on oConnSQL and used for both SQL
    ''' Server and Azure. SqlClient matches @ parameters by name, so here the order of the
    ''' AddWithValue calls does not have to follow the text.
    ''' </summary>
    Private Sub SQLServerPopulate(_timeTrackingList As List(Of TimeTracking))
        Dim strSQL As String = ""
        Dim sSQLString As String = ""
        Dim sSQLFields As String = ""
        Dim sSQLValues As String = ""
        Dim tempcount As Object = 0

        For Each lTimeTracking As TimeTracking In _timeTrackingList
            Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                sSQLString = ""
                RaiseEvent StatusEvent("Sending to database: TimeTracking")
                ' The same rule as in AccessPopulate applies: within one call the lookup runs for
                ' all records or for none, and when it is skipped tempcount stays 0 and every
                ' record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    strSQL = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(strSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                    tempcount = commandSQL.ExecuteScalar()
                End If
                If tempcount > 0 Then

                    ' The same SET rules as the Access writer: some fields keep their stored value
                    ' when empty, while the reference fields, Duration, Notes and BillableStatus
                    ' are set to DBNull.
                    sSQLString = "UPDATE timetracking Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLString &= "TimeCreated=@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLString &= ",TimeModified=@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLString &= ",EditSequence=@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLString &= ",TxnNumber=@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLString &= ",TxnDate=@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_ListID=@EntityRef_ListID"
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_FullName=@EntityRef_FullName"
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLString &= ",Rate=@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                        Else
                            .Parameters.AddWithValue("@Duration", Convert.DBNull)
                        End If
                        sSQLString &= ",Duration=@Duration"
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_ListID=@ClassRef_ListID"
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_FullName=@ClassRef_FullName"
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sSQLString &= ",Notes=@Notes"
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLString &= ",IsBillable=@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLString &= ",IsBilled=@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        sSQLString &= ",BillableStatus=@BillableStatus"

                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLString &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLString &= ",UserData=@UserData"
                        End If
                        ' Removes the same leading comma left by an empty TimeCreated.
                        sSQLString = sSQLString.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLString &= " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sSQLFields = ""
                    sSQLValues = ""
                    sSQLString = "INSERT INTO timetracking ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' The insert lists only non-empty fields, with TxnID first and no comma
                        ' before it.
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLFields &= "TxnID"
                            sSQLValues &= "@TxnID"
                        End If
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLFields &= ",TimeCreated"
                            sSQLValues &= ",@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLFields &= ",TimeModified"
                            sSQLValues &= ",@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLFields &= ",EditSequence"
                            sSQLValues &= ",@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLFields &= ",TxnNumber"
                            sSQLValues &= ",@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLFields &= ",TxnDate"
                            sSQLValues &= ",@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                            sSQLFields &= ",EntityRef_ListID"
                            sSQLValues &= ",@EntityRef_ListID"
                        End If
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                            sSQLFields &= ",EntityRef_FullName"
                            sSQLValues &= ",@EntityRef_FullName"
                        End If
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                            sSQLFields &= ",CustomerRef_ListID"
                            sSQLValues &= ",@CustomerRef_ListID"
                        End If
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                            sSQLFields &= ",CustomerRef_FullName"
                            sSQLValues &= ",@CustomerRef_FullName"
                        End If
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                            sSQLFields &= ",ItemServiceRef_ListID"
                            sSQLValues &= ",@ItemServiceRef_ListID"
                        End If
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                            sSQLFields &= ",ItemServiceRef_FullName"
                            sSQLValues &= ",@ItemServiceRef_FullName"
                        End If
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLFields &= ",Rate"
                            sSQLValues &= ",@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                            sSQLFields &= ",Duration"
                            sSQLValues &= ",@Duration"
                        End If
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                            sSQLFields &= ",ClassRef_ListID"
                            sSQLValues &= ",@ClassRef_ListID"
                        End If
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                            sSQLFields &= ",ClassRef_FullName"
                            sSQLValues &= ",@ClassRef_FullName"
                        End If
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                            sSQLFields &= ",PayrollItemWageRef_ListID"
                            sSQLValues &= ",@PayrollItemWageRef_ListID"
                        End If
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                            sSQLFields &= ",PayrollItemWageRef_FullName"
                            sSQLValues &= ",@PayrollItemWageRef_FullName"
                        End If
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                            sSQLFields &= ",Notes"
                            sSQLValues &= ",@Notes"
                        End If
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLFields &= ",IsBillable"
                            sSQLValues &= ",@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLFields &= ",IsBilled"
                            sSQLValues &= ",@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                            sSQLFields &= ",BillableStatus"
                            sSQLValues &= ",@BillableStatus"
                        End If
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLFields &= ",ExternalGUID"
                            sSQLValues &= ",@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLFields &= ",UserData"
                            sSQLValues &= ",@UserData"
                        End If

                        sSQLString &= sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' RecordEvent reports the running total of rows added and updated.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & lTimeTracking.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' MySQL version of the upsert, through MySqlClient on oConnMySQL. It differs from the other
    ''' writers in two ways. A failing existence check removes the row for that TxnID and inserts it
    ''' again. A record whose error message contains "The given key was not present in the
    ''' dictionary" is skipped without a log entry or NewError.
    ''' </summary>
    Private Sub MySQLServerPopulate(_timeTrackingList As List(Of TimeTracking))
        Dim strSQL As String = ""
        Dim sSQLString As String = ""
        Dim sSQLFields As String = ""
        Dim sSQLValues As String = ""
        Dim tempcount As Object = 0

        For Each lTimeTracking As TimeTracking In _timeTrackingList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                sSQLString = ""
                RaiseEvent StatusEvent("Sending to database: TimeTracking")
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' If the COUNT query throws, the record is treated as new. Any row with the
                    ' same TxnID is removed first, so the INSERT below does not add a second row
                    ' with that TxnID.
                    Try
                        strSQL = "SELECT COUNT(*) FROM timetracking WHERE TxnID = @TxnID"
                        commandMySQL = New MySqlCommand(strSQL, oConnMySQL)
                        commandMySQL.Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                        tempcount = commandMySQL.ExecuteScalar()
                    Catch ex As Exception
                        tempcount = 0
                        DeleteTxnRecordFromDB(TableNameDB, lTimeTracking.TxnID, False)
                    End Try
                End If
                If tempcount > 0 Then

                    ' The same SET rules as the Access and SQL Server writers.
                    sSQLString = "UPDATE timetracking Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLString &= "TimeCreated=@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLString &= ",TimeModified=@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLString &= ",EditSequence=@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLString &= ",TxnNumber=@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLString &= ",TxnDate=@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_ListID=@EntityRef_ListID"
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",EntityRef_FullName=@EntityRef_FullName"
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_ListID=@ItemServiceRef_ListID"
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ItemServiceRef_FullName=@ItemServiceRef_FullName"
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLString &= ",Rate=@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                        Else
                            .Parameters.AddWithValue("@Duration", Convert.DBNull)
                        End If
                        sSQLString &= ",Duration=@Duration"
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_ListID=@ClassRef_ListID"
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",ClassRef_FullName=@ClassRef_FullName"
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_ListID=@PayrollItemWageRef_ListID"
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", Convert.DBNull)
                        End If
                        sSQLString &= ",PayrollItemWageRef_FullName=@PayrollItemWageRef_FullName"
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sSQLString &= ",Notes=@Notes"
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLString &= ",IsBillable=@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLString &= ",IsBilled=@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        sSQLString &= ",BillableStatus=@BillableStatus"
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLString &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLString &= ",UserData=@UserData"
                        End If
                        sSQLString = sSQLString.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLString &= " WHERE TxnID=@TxnID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    ' The update counter rises only after ExecuteNonQuery returns.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sSQLFields = ""
                    sSQLValues = ""
                    sSQLString = "INSERT INTO timetracking ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTimeTracking.TxnID)
                            sSQLFields &= "TxnID"
                            sSQLValues &= "@TxnID"
                        End If
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated))
                            sSQLFields &= ",TimeCreated"
                            sSQLValues &= ",@TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified))
                            sSQLFields &= ",TimeModified"
                            sSQLValues &= ",@TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lTimeTracking.EditSequence)
                            sSQLFields &= ",EditSequence"
                            sSQLValues &= ",@EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(lTimeTracking.TxnNumber))
                            sSQLFields &= ",TxnNumber"
                            sSQLValues &= ",@TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate))
                            sSQLFields &= ",TxnDate"
                            sSQLValues &= ",@TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTimeTracking.EntityRef_ListID)
                            sSQLFields &= ",EntityRef_ListID"
                            sSQLValues &= ",@EntityRef_ListID"
                        End If
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTimeTracking.EntityRef_FullName)
                            sSQLFields &= ",EntityRef_FullName"
                            sSQLValues &= ",@EntityRef_FullName"
                        End If
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", lTimeTracking.CustomerRef_ListID)
                            sSQLFields &= ",CustomerRef_ListID"
                            sSQLValues &= ",@CustomerRef_ListID"
                        End If
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", lTimeTracking.CustomerRef_FullName)
                            sSQLFields &= ",CustomerRef_FullName"
                            sSQLValues &= ",@CustomerRef_FullName"
                        End If
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID)
                            sSQLFields &= ",ItemServiceRef_ListID"
                            sSQLValues &= ",@ItemServiceRef_ListID"
                        End If
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName)
                            sSQLFields &= ",ItemServiceRef_FullName"
                            sSQLValues &= ",@ItemServiceRef_FullName"
                        End If
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lTimeTracking.Rate))
                            sSQLFields &= ",Rate"
                            sSQLValues &= ",@Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.AddWithValue("@Duration", lTimeTracking.Duration)
                            sSQLFields &= ",Duration"
                            sSQLValues &= ",@Duration"
                        End If
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lTimeTracking.ClassRef_ListID)
                            sSQLFields &= ",ClassRef_ListID"
                            sSQLValues &= ",@ClassRef_ListID"
                        End If
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lTimeTracking.ClassRef_FullName)
                            sSQLFields &= ",ClassRef_FullName"
                            sSQLValues &= ",@ClassRef_FullName"
                        End If
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID)
                            sSQLFields &= ",PayrollItemWageRef_ListID"
                            sSQLValues &= ",@PayrollItemWageRef_ListID"
                        End If
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName)
                            sSQLFields &= ",PayrollItemWageRef_FullName"
                            sSQLValues &= ",@PayrollItemWageRef_FullName"
                        End If
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lTimeTracking.Notes)
                            sSQLFields &= ",Notes"
                            sSQLValues &= ",@Notes"
                        End If
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.AddWithValue("@IsBillable", Convert.ToBoolean(lTimeTracking.IsBillable))
                            sSQLFields &= ",IsBillable"
                            sSQLValues &= ",@IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(lTimeTracking.IsBilled))
                            sSQLFields &= ",IsBilled"
                            sSQLValues &= ",@IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", lTimeTracking.BillableStatus)
                            sSQLFields &= ",BillableStatus"
                            sSQLValues &= ",@BillableStatus"
                        End If
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lTimeTracking.ExternalGUID)
                            sSQLFields &= ",ExternalGUID"
                            sSQLValues &= ",@ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTimeTracking.UserData)
                            sSQLFields &= ",UserData"
                            sSQLValues &= ",@UserData"
                        End If

                        sSQLString &= sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' Records that fail with this message are skipped silently: no log line, no
                ' NewError, and no counter change.
                If ex.Message.Contains("The given key was not present in the dictionary") Then
                    Continue For
                End If
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & lTimeTracking.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle counterpart of the upsert. It uses ":" placeholders and positional binding, and
    ''' sends some values as text.
    ''' </summary>
    Private Sub OraclePopulate(_timeTrackingList As List(Of TimeTracking))
        Dim strSQL As String = ""
        Dim sSQLString As String = ""
        Dim sSQLFields As String = ""
        Dim sSQLValues As String = ""
        Dim tempcount As Object = 0

        For Each lTimeTracking As TimeTracking In _timeTrackingList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                sSQLString = ""
                RaiseEvent StatusEvent("Sending to database: TimeTracking")
                ' The same lookup rule as the other writers. The count query uses the Oracle
                ' :TxnID placeholder, and its single parameter lines up with the single
                ' placeholder.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    strSQL = "SELECT COUNT(*) FROM timetracking WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(strSQL, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", lTimeTracking.TxnID))
                    tempcount = commandOracle.ExecuteScalar()
                End If
                If tempcount > 0 Then

                    sSQLString = "UPDATE timetracking Set "
                    ' ODP.NET binds parameters by position unless BindByName is set, and it is not
                    ' set here. Each Parameters.Add must therefore stay in the same order as its
                    ' placeholder appears in the SET list, and TxnID comes last for the WHERE
                    ' clause.
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' Unlike the other three writers, the Oracle SET list adds every field
                        ' only when it is non-empty, including the reference fields, Duration and
                        ' Notes. An empty value therefore leaves the stored column as it was
                        ' instead of setting it to NULL.
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated)))
                            sSQLString &= "TimeCreated=:TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified)))
                            sSQLString &= ",TimeModified=:TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", lTimeTracking.EditSequence))
                            sSQLString &= ",EditSequence=:EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            ' TxnNumber is passed as the original string here, whereas the other
                            ' writers call Integer.Parse on it.
                            .Parameters.Add(New OracleParameter("TxnNumber", lTimeTracking.TxnNumber))
                            sSQLString &= ",TxnNumber=:TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate)))
                            sSQLString &= ",TxnDate=:TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", lTimeTracking.EntityRef_ListID))
                            sSQLString &= ",EntityRef_ListID=:EntityRef_ListID"
                        End If
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", lTimeTracking.EntityRef_FullName))
                            sSQLString &= ",EntityRef_FullName=:EntityRef_FullName"
                        End If
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", lTimeTracking.CustomerRef_ListID))
                            sSQLString &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", lTimeTracking.CustomerRef_FullName))
                            sSQLString &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID))
                            sSQLString &= ",ItemServiceRef_ListID=:ItemServiceRef_ListID"
                        End If
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName))
                            sSQLString &= ",ItemServiceRef_FullName=:ItemServiceRef_FullName"
                        End If
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(lTimeTracking.Rate)))
                            sSQLString &= ",Rate=:Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.Add(New OracleParameter("Duration", lTimeTracking.Duration))
                            sSQLString &= ",Duration=:Duration"
                        End If
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", lTimeTracking.ClassRef_ListID))
                            sSQLString &= ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", lTimeTracking.ClassRef_FullName))
                            sSQLString &= ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID))
                            sSQLString &= ",PayrollItemWageRef_ListID=:PayrollItemWageRef_ListID"
                        End If
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName))
                            sSQLString &= ",PayrollItemWageRef_FullName=:PayrollItemWageRef_FullName"
                        End If
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", lTimeTracking.Notes))
                            sSQLString &= ",Notes=:Notes"
                        End If
                        If lTimeTracking.IsBillable <> "" Then
                            ' IsBillable and IsBilled are passed as QuickBooks' text without
                            ' Convert.ToBoolean, unlike the other writers.
                            .Parameters.Add(New OracleParameter("IsBillable", lTimeTracking.IsBillable))
                            sSQLString &= ",IsBillable=:IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.Add(New OracleParameter("IsBilled", lTimeTracking.IsBilled))
                            sSQLString &= ",IsBilled=:IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", lTimeTracking.BillableStatus))
                            sSQLString &= ",BillableStatus=:BillableStatus"
                        End If
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", lTimeTracking.ExternalGUID))
                            sSQLString &= ",ExternalGUID=:ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", lTimeTracking.UserData))
                            sSQLString &= ",UserData=:UserData"
                        End If
                        sSQLString = sSQLString.Replace("UPDATE timetracking Set ,", "UPDATE timetracking Set ")
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", lTimeTracking.TxnID))
                            sSQLString &= " WHERE TxnID=:TxnID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    ' The update counter rises only after the statement runs.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sSQLFields = ""
                    sSQLValues = ""
                    sSQLString = "INSERT INTO timetracking ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' Fields and parameters are added in the same sequence, which the
                        ' positional binding needs for the VALUES list to match.
                        If lTimeTracking.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", lTimeTracking.TxnID))
                            sSQLFields &= "TxnID"
                            sSQLValues &= ":TxnID"
                        End If
                        If lTimeTracking.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(lTimeTracking.TimeCreated)))
                            sSQLFields &= ",TimeCreated"
                            sSQLValues &= ",:TimeCreated"
                        End If
                        If lTimeTracking.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(lTimeTracking.TimeModified)))
                            sSQLFields &= ",TimeModified"
                            sSQLValues &= ",:TimeModified"
                        End If
                        If lTimeTracking.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", lTimeTracking.EditSequence))
                            sSQLFields &= ",EditSequence"
                            sSQLValues &= ",:EditSequence"
                        End If
                        If lTimeTracking.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", lTimeTracking.TxnNumber))
                            sSQLFields &= ",TxnNumber"
                            sSQLValues &= ",:TxnNumber"
                        End If
                        If lTimeTracking.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(lTimeTracking.TxnDate)))
                            sSQLFields &= ",TxnDate"
                            sSQLValues &= ",:TxnDate"
                        End If
                        If lTimeTracking.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", lTimeTracking.EntityRef_ListID))
                            sSQLFields &= ",EntityRef_ListID"
                            sSQLValues &= ",:EntityRef_ListID"
                        End If
                        If lTimeTracking.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", lTimeTracking.EntityRef_FullName))
                            sSQLFields &= ",EntityRef_FullName"
                            sSQLValues &= ",:EntityRef_FullName"
                        End If
                        If lTimeTracking.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", lTimeTracking.CustomerRef_ListID))
                            sSQLFields &= ",CustomerRef_ListID"
                            sSQLValues &= ",:CustomerRef_ListID"
                        End If
                        If lTimeTracking.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", lTimeTracking.CustomerRef_FullName))
                            sSQLFields &= ",CustomerRef_FullName"
                            sSQLValues &= ",:CustomerRef_FullName"
                        End If
                        If lTimeTracking.ItemServiceRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_ListID", lTimeTracking.ItemServiceRef_ListID))
                            sSQLFields &= ",ItemServiceRef_ListID"
                            sSQLValues &= ",:ItemServiceRef_ListID"
                        End If
                        If lTimeTracking.ItemServiceRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemServiceRef_FullName", lTimeTracking.ItemServiceRef_FullName))
                            sSQLFields &= ",ItemServiceRef_FullName"
                            sSQLValues &= ",:ItemServiceRef_FullName"
                        End If
                        If lTimeTracking.Rate <> "" Then
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(lTimeTracking.Rate)))
                            sSQLFields &= ",Rate"
                            sSQLValues &= ",:Rate"
                        End If
                        If lTimeTracking.Duration <> "" Then
                            .Parameters.Add(New OracleParameter("Duration", lTimeTracking.Duration))
                            sSQLFields &= ",Duration"
                            sSQLValues &= ",:Duration"
                        End If
                        If lTimeTracking.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", lTimeTracking.ClassRef_ListID))
                            sSQLFields &= ",ClassRef_ListID"
                            sSQLValues &= ",:ClassRef_ListID"
                        End If
                        If lTimeTracking.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", lTimeTracking.ClassRef_FullName))
                            sSQLFields &= ",ClassRef_FullName"
                            sSQLValues &= ",:ClassRef_FullName"
                        End If
                        If lTimeTracking.PayrollItemWageRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", lTimeTracking.PayrollItemWageRef_ListID))
                            sSQLFields &= ",PayrollItemWageRef_ListID"
                            sSQLValues &= ",:PayrollItemWageRef_ListID"
                        End If
                        If lTimeTracking.PayrollItemWageRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", lTimeTracking.PayrollItemWageRef_FullName))
                            sSQLFields &= ",PayrollItemWageRef_FullName"
                            sSQLValues &= ",:PayrollItemWageRef_FullName"
                        End If
                        If lTimeTracking.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", lTimeTracking.Notes))
                            sSQLFields &= ",Notes"
                            sSQLValues &= ",:Notes"
                        End If
                        If lTimeTracking.IsBillable <> "" Then
                            .Parameters.Add(New OracleParameter("IsBillable", lTimeTracking.IsBillable))
                            sSQLFields &= ",IsBillable"
                            sSQLValues &= ",:IsBillable"
                        End If
                        If lTimeTracking.IsBilled <> "" Then
                            .Parameters.Add(New OracleParameter("IsBilled", lTimeTracking.IsBilled))
                            sSQLFields &= ",IsBilled"
                            sSQLValues &= ",:IsBilled"
                        End If
                        If lTimeTracking.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", lTimeTracking.BillableStatus))
                            sSQLFields &= ",BillableStatus"
                            sSQLValues &= ",:BillableStatus"
                        End If
                        If lTimeTracking.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", lTimeTracking.ExternalGUID))
                            sSQLFields &= ",ExternalGUID"
                            sSQLValues &= ",:ExternalGUID"
                        End If
                        If lTimeTracking.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", lTimeTracking.UserData))
                            sSQLFields &= ",UserData"
                            sSQLValues &= ",:UserData"
                        End If

                        sSQLString &= sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & lTimeTracking.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends database-side changes to QuickBooks. Rows are gathered from four readers (refresh,
    ''' update, add and delete) into one list and processed in that order, each routed by its
    ''' Operation text. Every row, successful or not, moves vrequestID on by one, so the request ID
    ''' equals the row's position starting at 1. A failure on one row is logged and the loop
    ''' continues. Only a cancel or an exception outside the loop ends the run early with False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. TimeTracking table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. TimeTracking table.")
            gRecordSent = 0
            Dim vrequestID As Integer = 1
            ' Request and reply XML for each row are collected here as pairs keyed by TxnID,
            ' starting empty for this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            timeTrackingListToUpd = New List(Of TimeTracking)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            ' The same reader variable is reused for each query, and each reader is closed before
            ' the next is assigned. A query that returns Nothing is skipped.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim lTimeTracking As New TimeTracking
                    ' SetDataFromDB fills the object from the current row, including the Operation
                    ' value tested below.
                    lTimeTracking.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(lTimeTracking)
                Loop
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim lTimeTracking As New TimeTracking
                    lTimeTracking.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(lTimeTracking)
                Loop
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim lTimeTracking As New TimeTracking
                    lTimeTracking.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(lTimeTracking)
                Loop
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim lTimeTracking As New TimeTracking
                    lTimeTracking.SetDataFromDB(dataReaderObject)
                    timeTrackingListToUpd.Add(lTimeTracking)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            ' Per-operation totals for the current table. The delete, add and update helpers use
            ' them as the total in their RecordEvent calls.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each lTimeTracking In timeTrackingListToUpd

                Try
                    ' The TxnID and UserData of the row being processed are published in globals.
                    ' The helpers read gIDKEYUpdating for requests and error records, and the
                    ' refresh, add and modify paths copy gUserData onto the records they write
                    ' back.
                    gIDKEYUpdating = lTimeTracking.TxnID
                    gUserData = lTimeTracking.UserData

                    ' Operation is compared with lowercase text exactly. A row whose value matches
                    ' none of the four still takes a request ID but sends nothing.
                    If lTimeTracking.Operation = "delete" Then
                        DeleteRecords(lTimeTracking)
                    End If

                    If lTimeTracking.Operation = "add" Then
                        AddRecords(lTimeTracking, vrequestID)
                    End If

                    If lTimeTracking.Operation = "update" Then
                        ModRecords(lTimeTracking, vrequestID)
                    End If

                    If lTimeTracking.Operation = "refresh" Then
                        RefreshRecords(lTimeTracking)
                    End If

                    vrequestID = vrequestID + 1

                Catch ex As Exception
                    vrequestID = vrequestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks TimeTracking table. TxnID:" & lTimeTracking.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Cancel is checked after each row, so the row in progress is finished first.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
            Next

            TraceUpdateSave(TableNameQB)
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks TimeTracking table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one transaction from QuickBooks by gIDKEYUpdating, writes it over the database row,
    ''' and marks the row's Operation field as Refreshed. WalkTimeTrackingRet does not read
    ''' UserData, so the row's own value is copied back from gUserData before writing. If the parse
    ''' yields no record, First throws, and the catch logs the error with the TxnID.
    ''' </summary>
    Private Sub RefreshRecords(_tempTimeTracking As TimeTracking)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            SendRequestToQB_TxnID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs a severity other than Error and a non-empty reply, so a warning
            ' severity still counts as success.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                timeTrackingList = New List(Of TimeTracking)
                WalkTimeTrackingQueryRs(timeTrackingList, gResponse)
                timeTrackingList.First.UserData = gUserData
                SendResponseToDatabase(timeTrackingList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, timeTrackingList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match reply gets this warning, followed by the error log and NewError
                ' below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "TimeTracking is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database TimeTracking Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one transaction in QuickBooks and records the request and reply. On status 0 it
    ''' counts the deletion and, when gRefreshDatabase is set, also removes the database row. Trial
    ''' mode skips the delete with only a warning and no error record. On failure the Operation
    ''' field is marked Error only when gSetOperationFieldToResult is set.
    ''' </summary>
    Private Sub DeleteRecords(_tempTimeTracking As TimeTracking)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' GetXmlRequest on the next line reads the request text held by the shared gXmlBuilder
            ' after this call.
            DeleteTxnRecordFromQB(_tempTimeTracking.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
            ' The saved reply is gResponse followed by the gResponseQBError text, so both are kept
            ' for this TxnID.
            gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gResponse & gResponseQBError))
            ' Only status 0 counts as deleted. gRecordDeleted against gRecordDeleteCount drives
            ' RecordEvent.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempTimeTracking.TxnID, gMyName, False)
                If gRefreshDatabase = True Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempTimeTracking.TxnID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempTimeTracking.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: " & "TimeTracking" & ". Record: " & _tempTimeTracking.TxnID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one transaction in QuickBooks from a database row. The steps run in a fixed order:
    ''' CheckBeforeSend_AddRq validates; the XML is built as header, body and footer; NewSendRequest
    ''' sends it; GetAttributesFromAddRs reads the reply. On success with gRefreshDatabase set, the
    ''' original row is deleted and replaced by the record parsed from the add reply.
    ''' </summary>
    Private Sub AddRecords(_tempTimeTracking As TimeTracking, _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim vResult As String = ""

            ' An empty string means the row passed validation. Any other text is the reason it
            ' failed; it is logged, recorded and saved as the reply for this TxnID.
            vResult = _tempTimeTracking.CheckBeforeSend_AddRq()
            If vResult = "" Then

                ' Header, body and footer must be built in this order on the shared gXmlBuilder
                ' before NewSendRequest sends the whole request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the method without sending, and marks the row as a failed add.
                vResult = _tempTimeTracking.BuildXml_AddRq()
                If vResult <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, vResult))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                ' The reply replaces gResponse, which the attribute reader, the saved reply list
                ' and the parser below all use.
                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult becomes Error when gResponseQBError has text, otherwise the
                ' status severity text. Later branches may overwrite it with Added or Error.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    ' Counted only for an add that was accepted.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase = True Then
                        ' The old row is removed by the TxnID it had in the database, and the
                        ' record parsed from the add reply is written in its place.
                        DeleteTxnRecordFromDB(TableNameDB, _tempTimeTracking.TxnID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        timeTrackingList = New List(Of TimeTracking)

                        ' True selects TimeTrackingAddRs as the response element in the parser.
                        WalkTimeTrackingQueryRs(timeTrackingList, gResponse, True)

                        ' UserData is not read from the reply, so the row's value is carried over
                        ' from gUserData.
                        timeTrackingList.First.UserData = gUserData
                        SendResponseToDatabase(timeTrackingList)
                        gOperationResult = "Added"
                        ' The Operation field is marked on the TxnID parsed from the reply, which
                        ' is the row just written.
                        SetOperationFieldTxnID(TableNameDB, timeTrackingList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a refresh, the row keeps its own TxnID and is marked Added only
                        ' when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                        End If
                    End If
                Else
                    ' A rejected add is marked Error whatever gSetOperationFieldToResult says, as
                    ' is a body-build failure above. Only a validation failure honours that flag.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: TimeTracking. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, vResult))
                glog.LogEntry(gError, "TimeTracking table. TxnID: " & _tempTimeTracking.TxnID & ". Error . " & vResult, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", vResult, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one changed row to QuickBooks as a modify request. After validation by
    ''' CheckBeforeSend_ModRq, the request is built and sent. When the reply's status is 3200, the
    ''' EditSequence from that reply replaces the row's value and the request is built and sent
    ''' again with the same request ID; there is no limit on attempts. On success the row is
    ''' refreshed from the modify reply when gRefreshDatabase is set.
    ''' </summary>
    Private Sub ModRecords(_tempTimeTracking As TimeTracking, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim vResult As String = ""
            Dim vResultEditSeq As String = ""

            vResultEditSeq = _tempTimeTracking.CheckBeforeSend_ModRq()
            If vResultEditSeq = "" Then
                Do
                    ' Each attempt rebuilds header, body and footer, so the body picks up the
                    ' EditSequence taken from the previous reply.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                    ' error) ends the method without sending, and marks the row as a failed
                    ' modify.
                    vResult = _tempTimeTracking.BuildXml_ModRq()
                    If vResult <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, vResult))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim TimeTrackingListAux As New List(Of TimeTracking)
                        ' The fourth argument selects TimeTrackingModRs. The EditSequence is read
                        ' from the first record parsed from the reply.
                        WalkTimeTrackingQueryRs(TimeTrackingListAux, gResponse, , True)
                        _tempTimeTracking.EditSequence = TimeTrackingListAux.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the last attempt's request and reply are saved; earlier attempts in the
                ' loop are not recorded.
                gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Counted only for an update that was accepted.
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Updated is set whether or not the database is refreshed, but the Operation
                    ' field is written only in the refresh branch.
                    gOperationResult = "Updated"
                    If gRefreshDatabase = True Then
                        timeTrackingList = New List(Of TimeTracking)
                        WalkTimeTrackingQueryRs(timeTrackingList, gResponse, , True)
                        ' UserData is restored from gUserData, as in AddRecords, because the
                        ' parser does not read it.
                        timeTrackingList.First.UserData = gUserData
                        SendResponseToDatabase(timeTrackingList)
                        SetOperationFieldTxnID(TableNameDB, timeTrackingList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A rejected modify marks the row Error without checking
                    ' gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: TimeTracking. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed. The reason is saved as the reply, logged and recorded, and
                ' the Operation field is marked only when gSetOperationFieldToResult is set.
                gRequestXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempTimeTracking.TxnID, vResultEditSeq))
                glog.LogEntry(gError, "TimeTracking table. TxnID: " & _tempTimeTracking.TxnID & ". Error . " & vResultEditSeq, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempTimeTracking.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", vResultEditSeq, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. TimeTracking table. TxnID:" & _tempTimeTracking.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a qbXML reply into TimeTracking objects appended to the given list. The reply comes
    ''' from _Response when it is non-empty, otherwise from gResponse. The flags choose which
    ''' response element must be present, with _AddRs checked before _ModRs. Parse errors are logged
    ''' and recorded, and records already appended stay in the list.
    ''' </summary>
    Private Sub WalkTimeTrackingQueryRs(_timeTrackingList As List(Of TimeTracking), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Exit Sub
            End If

            Dim gResponseNodeList As XmlNodeList
            Dim i As Integer
            Dim TimeTrackingRetNode As XmlNode

            ' If both _Response and gResponse are empty, LoadXml throws; the catch logs it and the
            ' list is left unchanged.
            Dim myXmlDoc As New XmlDocument

            If _Response <> "" Then
                myXmlDoc.LoadXml(_Response)
            Else
                myXmlDoc.LoadXml(gResponse)
            End If

            ' Without either flag the element looked for is TimeTrackingQueryRs, the one returned
            ' by query and iterator requests.
            If _AddRs Then
                gResponseNodeList = myXmlDoc.GetElementsByTagName("TimeTrackingAddRs")
            ElseIf _ModRs Then
                gResponseNodeList = myXmlDoc.GetElementsByTagName("TimeTrackingModRs")
            Else
                gResponseNodeList = myXmlDoc.GetElementsByTagName("TimeTrackingQueryRs")
            End If
            ' Only the first matching response element is kept in gResponseNode. The status tested
            ' is the global gStatusCode from the last attribute read, not a value taken from this
            ' XML. A negative code skips parsing, and a non-numeric code throws into the catch.
            If gResponseNodeList.Count > 0 Then
                gResponseNode = gResponseNodeList.Item(0)
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The path starts with //, which XPath evaluates from the document root. Every
                    ' TimeTrackingRet in the whole reply is selected, not only those under
                    ' gResponseNode.
                    Dim TimeTrackingNodeList As XmlNodeList = gResponseNode.SelectNodes("//TimeTrackingRet")
                    For i = 0 To TimeTrackingNodeList.Count - 1
                        If gCancel = True Then
                            Exit Sub
                        End If
                        TimeTrackingRetNode = TimeTrackingNodeList.Item(i)
                        WalkTimeTrackingRet(TimeTrackingRetNode, _timeTrackingList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing TimeTracking Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkTimeTrackingQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one TimeTrackingRet node into a new TimeTracking and appends it to the list. Each
    ''' field is set only when its child element exists, so missing elements keep the value the
    ''' TimeTracking object starts with. Reference fields read ListID and FullName only when the
    ''' parent element is present. UserData is not read here, so callers that write back to the
    ''' database copy gUserData onto the record.
    ''' </summary>
    Private Sub WalkTimeTrackingRet(TimeTrackingRet As XmlNode, _timeTrackingList As List(Of TimeTracking))
        Try
            If gCancel = True Then
                Exit Sub
            End If
            If TimeTrackingRet Is Nothing Then
                Exit Sub
            End If

            ' The record is appended only after every field is read, so a node that throws partway
            ' adds nothing to the list.
            Dim lRet As New TimeTracking

            With lRet
                ' TxnID is the key the writers use to look up, update and delete rows.
                If Not TimeTrackingRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = TimeTrackingRet.SelectSingleNode("./TxnID").InnerText
                ' Dates and times pass through DateTimeFromQBToDB before storage. The database writers
                ' convert these strings again with Convert.ToDateTime.
                If Not TimeTrackingRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(TimeTrackingRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not TimeTrackingRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(TimeTrackingRet.SelectSingleNode("./TimeModified").InnerText)
                If Not TimeTrackingRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = TimeTrackingRet.SelectSingleNode("./EditSequence").InnerText
                ' TxnNumber, Rate and Duration stay as the text QuickBooks sent. The writers parse
                ' Rate, parse TxnNumber in all but the Oracle writer, and store Duration as text.
                If Not TimeTrackingRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = TimeTrackingRet.SelectSingleNode("./TxnNumber").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = DateTimeFromQBToDB(TimeTrackingRet.SelectSingleNode("./TxnDate").InnerText)
                ' A reference with a ListID but no FullName, or the reverse, fills only the part
                ' that is present.
                If Not TimeTrackingRet.SelectSingleNode("./EntityRef") Is Nothing Then
                    If Not TimeTrackingRet.SelectSingleNode("./EntityRef/ListID") Is Nothing Then .EntityRef_ListID = TimeTrackingRet.SelectSingleNode("./EntityRef/ListID").InnerText
                    If Not TimeTrackingRet.SelectSingleNode("./EntityRef/FullName") Is Nothing Then .EntityRef_FullName = TimeTrackingRet.SelectSingleNode("./EntityRef/FullName").InnerText
                End If
                If Not TimeTrackingRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not TimeTrackingRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = TimeTrackingRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If Not TimeTrackingRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = TimeTrackingRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If Not TimeTrackingRet.SelectSingleNode("./ItemServiceRef") Is Nothing Then
                    If Not TimeTrackingRet.SelectSingleNode("./ItemServiceRef/ListID") Is Nothing Then .ItemServiceRef_ListID = TimeTrackingRet.SelectSingleNode("./ItemServiceRef/ListID").InnerText
                    If Not TimeTrackingRet.SelectSingleNode("./ItemServiceRef/FullName") Is Nothing Then .ItemServiceRef_FullName = TimeTrackingRet.SelectSingleNode("./ItemServiceRef/FullName").InnerText
                End If
                If Not TimeTrackingRet.SelectSingleNode("./Rate") Is Nothing Then .Rate = TimeTrackingRet.SelectSingleNode("./Rate").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./Duration") Is Nothing Then .Duration = TimeTrackingRet.SelectSingleNode("./Duration").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not TimeTrackingRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = TimeTrackingRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not TimeTrackingRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = TimeTrackingRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If Not TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef") Is Nothing Then
                    If Not TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/ListID") Is Nothing Then .PayrollItemWageRef_ListID = TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/ListID").InnerText
                    If Not TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/FullName") Is Nothing Then .PayrollItemWageRef_FullName = TimeTrackingRet.SelectSingleNode("./PayrollItemWageRef/FullName").InnerText
                End If
                If Not TimeTrackingRet.SelectSingleNode("./Notes") Is Nothing Then .Notes = TimeTrackingRet.SelectSingleNode("./Notes").InnerText
                ' IsBillable and IsBilled keep QuickBooks' text; the writers decide how to convert
                ' them.
                If Not TimeTrackingRet.SelectSingleNode("./IsBillable") Is Nothing Then .IsBillable = TimeTrackingRet.SelectSingleNode("./IsBillable").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./IsBilled") Is Nothing Then .IsBilled = TimeTrackingRet.SelectSingleNode("./IsBilled").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./BillableStatus") Is Nothing Then .BillableStatus = TimeTrackingRet.SelectSingleNode("./BillableStatus").InnerText
                If Not TimeTrackingRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = TimeTrackingRet.SelectSingleNode("./ExternalGUID").InnerText

            End With

            _timeTrackingList.Add(lRet)

        Catch ex As Exception
            ' Errors here are logged under a fixed source name rather than gMyName.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkTimeTrackingRet", ex.Message)
        End Try
    End Sub

End Class
