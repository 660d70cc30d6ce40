' Copies credit card charge records from QuickBooks into a database table by one of three routes:
' a single query, date-range windows, or a two-thread paged read. Populate is the entry point. It
' checks for cancellation, then takes the windowed route when the task sets a chunk size in days;
' otherwise it counts records and either pages through an iterator or queries everything at once.
' Responses are parsed by WalkCreditCardChargeQueryRs into lists, and SendResponseToDatabase
' writes those lists. Results pass between steps through shared global fields such as gResponse,
' gRetCount, gStatusCode and gStatusMessage, so each step must run after the call that sets what
' it reads.
Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports System.Threading
Imports SDKCore10.CreditCardCharge

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Holds the batch currently being parsed or written; each populate path replaces it with a
    ''' fresh list before use so earlier records are not written again.
    ''' </summary>
    Public creditCardChargeList As New List(Of CreditCardCharge)
    Public creditCardChargeListToUpd As New List(Of CreditCardCharge)


    ''' <summary>
    ''' Table identifier and capability flags for this table; every operation is declared as
    ''' allowed.
    ''' </summary>
    Public Const EnumTableName = qbTableName.CreditCardCharge
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Progress, cancellation and record notifications for the caller; every gCancel check raises
    ''' CancelEvent before returning.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Raw XML responses in the threaded path; the reader thread enqueues each response and
    ''' immediately peeks and dequeues it itself.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)

    ''' <summary>
    ''' Running count of records fetched by the reader thread, compared against gtotalRecord to
    ''' decide when paging stops.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Parsed pages handed from the reader thread to the writer loop; every Enqueue and Dequeue on
    ''' it locks on this queue object.
    ''' </summary>
    Private mCreditCardChargeParsedQueue As New Queue(Of List(Of CreditCardCharge))


    ''' <summary>
    ''' Returns False on cancellation, an empty response, a -1 status, a missing database connection
    ''' or an exception, and True otherwise, including when the count is zero or QuickBooks reports
    ''' no matching records.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating CreditCardCharge Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating CreditCardCharge Table.")

            gRecordSent = 0
            creditCardChargeList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' A positive chunk size takes precedence over record counting, so the windowed path
            ' runs even for small tables.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            ' A count of "0" skips all querying and goes straight to the status-message checks at
            ' the end, which still return True.
            GetRecordCount(TableNameQB, qbTableName.CreditCardCharge)
            If gRetCount = "0" Then
                'if no records are returned the count will be zero you can exit
            Else
                ' Only a count above the page size switches to paging: with a page size of 1000, a
                ' count of exactly 1000 still uses the single query below. An unparsable count
                ' also falls through to the single query.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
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
                    Return (False)
                End If
                SendRequestToQB(TableNameQB, qbTableName.CreditCardCharge)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' An empty response means the request produced nothing; gStatusMessage supplies
                ' the reason for the log.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CreditCardCharge: " & gStatusMessage, gMyName, False)
                    Return (False)
                End If
                ' The status checks below read gStatusCode and gStatusMessage, so this call must
                ' come after the request and before them.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "CreditCardCharge: " & gStatusMessage, gMyName, False)
                    Return (False)
                End If
                If gStatusCode = "0" Then

                    'fill the list of records from quickbooks
                    TracePopulateSave(TableNameQB, "")
                    WalkCreditCardChargeQueryRs(creditCardChargeList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return (False)
                    End If
                    ' Table preparation comes after parsing, so a failed or cancelled query leaves
                    ' existing rows in place; in delete mode the table is recreated or emptied
                    ' only when gTableHasRecords is False.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return (False)
                    End If
                    ' Resets the total to the number of records actually parsed rather than the
                    ' earlier count.
                    gtotalRecord = creditCardChargeList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(creditCardChargeList)

                    Return (True)
                End If
            End If
            ' Reached when the count was zero or the status code was neither 0 nor -1; a no-match
            ' message is treated as an empty table rather than as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CreditCardCharge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return (True)
            End If
            glog.LogEntry(gWarning, "Could not populate CreditCardCharge Table. " & gStatusMessage, gMyName, False)
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating CreditCardCharge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Walks the task's date range in windows of NumberOfDayInChunk days, querying and writing each
    ''' window before moving to the next, so only one window's records are held at a time. The table
    ''' is prepared and the connection opened once, before the first window.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try

            gRecordSent = 0
            mRecordCount = 0
            creditCardChargeList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating CreditCardCharge Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return (False)
            End If


            Dim inProgressFromDate As String = ""
            Dim chunk = gTask.NumberOfDayInChunk
            Dim dateMacro = gTask.DateMacro
            Dim fromDate = gTask.FromDate
            Dim toDate = gTask.ToDate

            ' Named macros are turned into a concrete fromDate and toDate; All and Custom keep the
            ' task's own dates.
            If dateMacro <> Enumerations.qbReportDateMacro.All And dateMacro <> Enumerations.qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(dateMacro, fromDate, toDate)
            End If

            While True
                creditCardChargeList = New List(Of CreditCardCharge)
                gResponse = ""
                ' The window ends chunk days after fromDate: with a 30-day chunk, a window
                ' starting on day 0 ends on day 30 and the next starts on day 31, so windows never
                ' overlap.
                inProgressFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, chunk, Date.Parse(fromDate)).ToString)


                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.CreditCardCharge, fromDate, inProgressFromDate, toDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                GetAttributes(TableNameQB)

                ' A -1 status ends the whole run, while any other non-zero status skips writing
                ' this window and moves on to the next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "CreditCardCharge: " & gStatusMessage, gMyName, False)
                    Return (False)
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkCreditCardChargeQueryRs(creditCardChargeList, "", False, False)
                    If creditCardChargeList.Count > 0 Then
                        ' Windows that return records set gtotalRecord from the running added and
                        ' updated row counters rather than from the list size.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(creditCardChargeList)
                End If

                ' Stops once a chunk's end reaches or passes toDate. The last chunk's query stops
                ' at toDate.
                If Date.Parse(inProgressFromDate) < Date.Parse(toDate) Then
                    ' Moves one day past the window end, so the next window starts just after this
                    ' one stopped.
                    fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(inProgressFromDate)).ToString)
                Else
                    Return True
                End If

            End While


        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkCreditCardCharge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Overlaps fetching and writing: a reader thread fetches and parses pages while this thread
    ''' writes each parsed page to the database as it arrives.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' Starts from the count query's total and drops by one page size per batch written; the
        ' writer stops at zero or below once the reader has ended with nothing left queued. With 2500 records and pages of 1000 it writes three
        ' batches (2500, 1500, 500, -500).
        Dim remainingRecordCount As Integer = gtotalRecord
        Try

            ' Fresh queues for each run, so pages left over from an earlier cancelled run are
            ' never written.
            mResponseQueue = New Queue(Of String)
            mCreditCardChargeParsedQueue = New Queue(Of List(Of CreditCardCharge))

            mRecordCount = 0
            creditCardChargeList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If


            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The reader starts before the connection is opened, so fetching goes ahead while the
            ' connection is being set up.
            Dim dataReceiver = New Thread(AddressOf GetRecordsFromQb)
            dataReceiver.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return (False)
            End If


            While True
                If gCancel Then
                    ' Aborting raises a thread-abort exception in the reader, and the reader's
                    ' catch block returns quietly on that message.
                    dataReceiver.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                ' Once the reader thread has ended and its last batch is taken, the loop ends.
                If Not dataReceiver.IsAlive AndAlso mCreditCardChargeParsedQueue.Count = 0 Then Exit While
                ' With no batch ready, the loop goes straight back to recheck cancellation and the
                ' reader's state without pausing.
                If mCreditCardChargeParsedQueue.Count = 0 Then
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    dataReceiver.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                remainingRecordCount = remainingRecordCount - gTask.AmountRecordsPerQuery

                ' The lock is needed because the reader may be enqueuing on the same queue at the
                ' same moment.
                SyncLock mCreditCardChargeParsedQueue
                    creditCardChargeList = mCreditCardChargeParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(creditCardChargeList)

                ' Replaced so the list just written is not reused as the next batch.
                creditCardChargeList = New List(Of CreditCardCharge)

                ' All three conditions must hold, because the count alone can reach zero while the
                ' reader still has pages to deliver.
                If remainingRecordCount <= 0 AndAlso Not dataReceiver.IsAlive AndAlso mCreditCardChargeParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While

            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCharge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Reader thread: requests pages through the iterator until the fetched count reaches the
    ''' total or a page comes back empty, queuing each parsed page for the writer.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim creditCardChargeParsedList As New List(Of CreditCardCharge)
        Try
            ' The first call, with True, starts a QuickBooks iterator; later calls pass False and
            ' gIteratorID to continue the same iterator.
            GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCharge, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first page's count plus what the iterator reports as remaining:
            ' 1000 returned with 1500 remaining gives 2500, so two more pages follow, 1000 and
            ' then 500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkCreditCardChargeQueryRs(creditCardChargeParsedList, mResponseQueue.Dequeue, False, False)
            SyncLock mCreditCardChargeParsedQueue
                mCreditCardChargeParsedQueue.Enqueue(creditCardChargeParsedList)
            End SyncLock
            creditCardChargeParsedList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If

            ' The loop also exits on a page of zero records, so it cannot keep requesting if the
            ' remaining count was higher than the records actually delivered.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If

                ' Pauses in 100 ms steps while more than ten raw responses are waiting.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCharge,
                                 False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list for each page keeps each queued page separate from the list the
                ' writer is currently holding.
                creditCardChargeParsedList = New List(Of CreditCardCharge)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCreditCardChargeQueryRs(creditCardChargeParsedList, mResponseQueue.Dequeue, False, False)
                SyncLock mCreditCardChargeParsedQueue
                    mCreditCardChargeParsedQueue.Enqueue(creditCardChargeParsedList)
                End SyncLock
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' An abort from the writer or a cancellation ends the thread quietly. Other errors are
            ' logged and recorded, and the writer then finishes once this thread has ended and the
            ' queue is empty.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Return
            glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCharge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            Return
        End Try
    End Sub
End Class
