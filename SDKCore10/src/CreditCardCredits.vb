' Loads CreditCardCredit records from QuickBooks into a database table, with Populate choosing one
' of four paths: one request, a series of date windows, the paged PopulateBlock, or a two-thread
' producer and consumer. Each path parses QuickBooks replies with WalkCreditCardCreditQueryRs into
' a list of CreditCardCredit objects and passes that list to SendResponseToDatabase. The routines
' share state through globals such as gCancel, gResponse, gStatusCode, gRetCount and gtotalRecord,
' so each request must come before the attribute parse and status checks that read it. gCancel is
' checked between steps, and a set flag raises CancelEvent and ends the load with False.
#Region " Imports"
Imports Enumerations
#End Region

Partial Public Class CreditCardCredits

#Region " Constants"
    ' QBWC Populate iterator
    Public Const TableNameQB As String = "CreditCardCredit"
    ''' <summary>
    ''' Lower-case name used for database table work (CreateTable, DeleteRecordFromDB); TableNameQB
    ''' is the name used in QuickBooks requests.
    ''' </summary>
    Public Const TableNameDB As String = "creditcardcredit"
    Public Const EnumTableName As qbTableName = qbTableName.[CreditCardCredit]
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

#End Region

#Region " Member Variable Declarations"
    ''' <summary>
    ''' Each load, date window and batch gets a new list here, so this holds only the records of the
    ''' batch most recently parsed or sent.
    ''' </summary>
    Public creditCardCreditList As List(Of CreditCardCredit) = New List(Of CreditCardCredit)
    Public creditCardCreditListToUpd As List(Of CreditCardCredit) = New List(Of CreditCardCredit)
#End Region

#Region " Events"
    'Fire Events
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler
#End Region

#Region " Class Methods"

#Region " Non Iterator Method Routines"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Do an iterator query, and fill List of class objects
    ''' </summary>
    ''' <returns>true if success; otherwise false</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Any exception is logged and recorded through NewError, and Populate then returns False.
        Try
            glog.LogEntry(gInfo, "Populating CreditCardCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating CreditCardCredit Table.")
            gRecordSent = 0

            creditCardCreditList = New List(Of CreditCardCredit)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()

                Return False
            End If

            ' A positive NumberOfDayInChunk is checked before any count request, so the
            ' date-window path replaces all count-based choices below.
            If gTask.NumberOfDayInChunk > 0 Then Return PopulateBlockDateInChunk()

            ' The count comes back as text in gRetCount. If it is "0", the request and parse are
            ' skipped and control goes to the warning log at the end, which returns True.
            GetRecordCount(TableNameQB, qbTableName.[CreditCardCredit])
            If gRetCount <> "0" Then
                ' A count that fails to parse, or is at or below AmountRecordsPerQuery, falls
                ' through to one request. For example, 2500 records at 1000 per query go to a
                ' paged path, and 800 records are fetched at once.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses the threaded producer and consumer over
                        ' the sequential PopulateBlock.
                        If gPopulateMultiThreading Then Return PopulateBlockMultiThreat()
                        Return PopulateBlock()
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.[CreditCardCredit])
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' parse the response for statusCode, statusSeverity and statusMessage
                If gResponse = "" Then
                    ' With an empty reply, the last status message is logged and the load fails
                    ' before any database work.
                    glog.LogEntry(gError, "CreditCardCredit: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' Only "-1" fails the load and only "0" sends data. Any other status code falls to
                ' the logging at the end, which returns True.
                If gStatusCode = "-1" Then ' error
                    glog.LogEntry(gError, "CreditCardCredit: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then ' success
                    ' trace
                    TracePopulateSave(TableNameQB, "")
                    ' parse response, fill list of objects
                    WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'Check that table has no records in order to optimize update sql statement
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' now send the records to the Database
                    ' verify if database connection is active, if not, opens a connection
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is reset to the parsed list size, so progress counts the
                    ' records actually sent rather than the earlier reported count.
                    gtotalRecord = creditCardCreditList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(creditCardCreditList)

                    Return True
                End If
            End If

            ' The not-found message is logged as an empty or unsupported table. Both branches
            ' return True, so in Populate's own code False comes only from an exception, a -1
            ' status, an empty reply, a cancel or a failed connection.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CreditCardCredit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate CreditCardCredit Table. " & gStatusMessage, gMyName, False)
                Return True
            End If

        Catch e As Exception
            glog.LogEntry(gError, "Error Populating CreditCardCredit  Table. " & e.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", e.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Running count of records received in the threaded path. GetRecordsFromQb adds each page's
    ''' count on its background thread and stops paging once this reaches gtotalRecord.
    ''' </summary>
    Dim mRecordCount As Integer = 0

#End Region


#Region "Block Date In Chunk"

    ''' <summary>
    ''' Each window's records are sent to the database before the next window is requested, so
    ''' memory holds only one window of records at a time.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            creditCardCreditList = New List(Of CreditCardCredit)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is prepared once, before the first window, so later windows add to it and
            ' are not cleared again.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' verify if database connection is active, if not, opens a connection
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating CreditCardCredit Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Holds the end date of the current window in the format QBFormatDate produces.
            Dim resp2 As String = ""
            Dim numday As Long = gTask.NumberOfDayInChunk
            Dim dateMacro As qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim toDate As String = gTask.ToDate

            ' A named date macro replaces the task's FromDate and ToDate. All and Custom
            ' keep them as set.
            If dateMacro <> qbReportDateMacro.All And dateMacro <> qbReportDateMacro.Custom Then FromDataMacroToDateRange(dateMacro, fromDate, toDate)
            Do

                creditCardCreditList = New List(Of CreditCardCredit)
                gResponse = ""
                ' The window end is fromDate plus numday days, and the next window starts the day
                ' after. With numday 7, a window from day 1 ends on day 8 and the next starts on
                ' day 9, so each window spans numday + 1 days with no overlap.
                resp2 = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, numday, Date.Parse(fromDate)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.[CreditCardCredit], fromDate, resp2, toDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' A -1 status stops the whole range with False. A code other than -1 or 0 skips
                ' this window's records and moves on to the next window.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then ' error
                    glog.LogEntry(gError, "CreditCardCredit: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then ' success
                    ' trace
                    TracePopulateSave(TableNameQB, "")
                    ' parse response, fill list of objects
                    WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)

                    ' For a non-empty window, gtotalRecord comes from the running added and
                    ' updated counters in GlobalVariable, not from this window's list size.
                    If creditCardCreditList.Count > 0 Then gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    ' now send the records to the Database
                    SendResponseToDatabase(creditCardCreditList)
                End If
                ' Stops once a chunk end reaches or passes toDate. The last request stops at
                ' toDate.
                If DateTime.Parse(resp2) >= DateTime.Parse(toDate) Then Return True
                ' The next window starts one day after the previous window's end, which keeps the
                ' windows contiguous.
                fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(resp2)).ToString)
            Loop
        Catch e As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkCreditCardCredit  Table. " & e.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", e.Message)
            Return False
        End Try
    End Function

#End Region

#Region " MultiThreat Iterator Method Routines"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Do an iterator query, and fill List of class objects
    ''' </summary>
    ''' <returns>true if success; otherwise false</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private mResponseQueue As New Queue(Of String)
    Private mCreditCardCreditParsedQueue As New Queue(Of List(Of CreditCardCredit))

    ''' <summary>
    ''' Producer and consumer: GetRecordsFromQb fills mCreditCardCreditParsedQueue on a background
    ''' thread while this loop sends each batch to the database. totalRec starts at the record count
    ''' and drops by AmountRecordsPerQuery for each batch sent. The loop ends once the fetch thread
    ''' has ended and the queue is empty, whether or not it has reached zero. For example, 2500
    ''' records at 1000 per query go 2500, 1500, 500, -500, so three batches are sent.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim dateMacro As String = ""
        ' Copies the count Populate parsed before GetRecordsFromQb recalculates gtotalRecord on
        ' the other thread, so the countdown starts from the first count.
        Dim totalRec As Integer = gtotalRecord

        Try
            mResponseQueue = New Queue(Of String)
            mCreditCardCreditParsedQueue = New Queue(Of List(Of CreditCardCredit))
            mRecordCount = 0
            creditCardCreditList = New List(Of CreditCardCredit)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The fetch thread starts before the database connection is checked, so QuickBooks
            ' requests run while the connection opens.
            Dim GetRecords As New Threading.Thread(AddressOf GetRecordsFromQb)
            GetRecords.Start()

            ' verify if database connection is active, if not, opens a connection
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            Do

                If gCancel Then
                    ' The exception this abort raises on the fetch thread is caught there and
                    ' treated as a cancel, so no error is logged for it.
                    GetRecords.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Once the fetch thread has ended and its last batch is taken, the loop ends.
                If Not GetRecords.IsAlive AndAlso mCreditCardCreditParsedQueue.Count = 0 Then GoTo Out
                ' When the queue is empty but the fetcher is alive, control jumps to the loop end
                ' and checks again at once, with no pause.
                If mCreditCardCreditParsedQueue.Count = 0 Then

                    GoTo loop1
                End If
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    GetRecords.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                totalRec -= gTask.AmountRecordsPerQuery

                ' This lock is shared with the Enqueue calls in GetRecordsFromQb, so a dequeue
                ' never overlaps the background thread adding a batch.
                SyncLock mCreditCardCreditParsedQueue
                    creditCardCreditList = mCreditCardCreditParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(creditCardCreditList)
                creditCardCreditList = New List(Of CreditCardCredit)
                ' The loop continues while any of three things holds: the countdown is above zero,
                ' the fetcher is alive, or a batch is still queued. It ends only when all three
                ' are false.
                If totalRec > 0 OrElse GetRecords.IsAlive OrElse mCreditCardCreditParsedQueue.Count > 0 Then
                    GoTo loop1
                End If
                GoTo Out
loop1:
            Loop

Out:
            ' True is returned whether the loop ends at the countdown check or at the empty-queue
            ' check. Fetch errors are logged on the fetch thread and do not change this result.
            Return True
        Catch e As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCredit  Table. " & e.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", e.Message, "")
            ' Only this path saves an error trace on failure, next to the log entry and NewError
            ' record.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    Private Sub GetRecordsFromQb()
        ' Holds one page of parsed records. A new list is created after each enqueue, so a list
        ' already handed to the consumer is never written again.
        Dim lCustomerParsedQueue As New List(Of CreditCardCredit)

        Try
            ' The first call passes True and no iterator ID. Later calls pass False and
            ' gIteratorID, which continues the same query page by page.
            GetRecordAndDataStart(TableNameQB, qbTableName.[CreditCardCredit], True, "")
            ' Each reply goes through mResponseQueue and is dequeued in the same pass, after its
            ' trace is saved from the head of the queue.
            mResponseQueue.Enqueue(gResponse)

            ' The total is recalculated from the first reply as returned plus remaining. For
            ' example, 1000 returned and 1500 remaining gives 2500, and the loop below runs until
            ' mRecordCount reaches it or a page comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' trace
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkCreditCardCreditQueryRs(lCustomerParsedQueue, mResponseQueue.Dequeue, False, False)
            SyncLock mCreditCardCreditParsedQueue
                mCreditCardCreditParsedQueue.Enqueue(lCustomerParsedQueue)
            End SyncLock
            lCustomerParsedQueue = New List(Of CreditCardCredit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If

            ' The loop ends when the count received reaches the recalculated total, when a page
            ' returns zero records, or on cancel.
            While mRecordCount < gtotalRecord

                If gCancel Then
                    Return
                End If

                ' Pauses in 100 ms steps while more than 10 raw replies are waiting in
                ' mResponseQueue.
                While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, qbTableName.[CreditCardCredit], False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                lCustomerParsedQueue = New List(Of CreditCardCredit)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCreditCardCreditQueryRs(lCustomerParsedQueue, mResponseQueue.Dequeue, False, False)
                SyncLock mCreditCardCreditParsedQueue
                    mCreditCardCreditParsedQueue.Enqueue(lCustomerParsedQueue)
                End SyncLock
                ' gRetCount is read after the page is parsed and queued. A zero count ends the
                ' loop, so even an empty final page is enqueued first.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception
            ' Aborts and cancels end the thread quietly. Any other exception is logged and
            ' recorded, and the thread then ends, which the consumer loop sees through IsAlive.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCredit  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")

        End Try

    End Sub

#End Region

#End Region

End Class
