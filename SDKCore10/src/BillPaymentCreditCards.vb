' Loads QuickBooks bill payment credit card records into a database table by one of four paths
' chosen in Populate: date-range chunks, one single query, paged blocks through PopulateBlock, or
' a two-thread pipeline. In the pipeline, GetRecordsFromQb runs on a background thread, fetching
' iterator pages, parsing each into a list and queuing it, while PopulateBlockMultiThreat dequeues
' the lists and writes them to the database. Results pass through shared globals such as
' gResponse, gStatusCode, gStatusMessage, gRetCount and gtotalRecord, so each helper call must be
' followed by reading them before the next call overwrites them. Every path checks gCancel between
' steps and raises CancelEvent before returning False.
Imports System.Threading.Thread
Imports Enumerations

Partial Public Class BillPaymentCreditCards


    ''' <summary>
    ''' Working batch filled by WalkBillPaymentCreditCardQueryRs and passed to
    ''' SendResponseToDatabase; each path replaces it with a new list before the next batch.
    ''' </summary>
    Public billPaymentCreditCardList As New List(Of BillPaymentCreditCard)
    Public billPaymentCreditCardListToUpd As New List(Of BillPaymentCreditCard)
    ''' <summary>
    ''' The QuickBooks name is used for requests, tracing and errors; the lowercase database name is
    ''' used for creating and clearing the table.
    ''' </summary>
    Public Const TableNameQB As String = "BillPaymentCreditCard"
    Public Const TableNameDB As String = "billpaymentcreditcard"
    Public Const EnumTableName As qbTableName = qbTableName.BillPaymentCreditCard

    ''' <summary>
    ''' Capability flags: inserts, deletes, full populate and refresh are allowed, updates are not.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Holds raw reply strings on the fetch thread between receiving and parsing; the fetch loop
    ''' sleeps while more than ten are waiting.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Running count of records fetched so far, compared against gtotalRecord to end the fetch
    ''' loop.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Hand-off between the fetch thread and the writer; both sides lock on this queue itself
    ''' around Enqueue and Dequeue.
    ''' </summary>
    Private mBillPaymentCreditCardParsedQueue As New Queue(Of List(Of BillPaymentCreditCard))
#Region "Populate"
    ''' <summary>
    ''' Returns False on cancel, query failure, status "-1", missing database connection or an
    ''' exception, and True otherwise, including the warning cases at the end. With
    ''' AmountRecordsPerQuery 1000, a count of 2500 goes to a block path and a count of 800 to the
    ''' single query below.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating BillPaymentCreditCard Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating BillPaymentCreditCard Table.")
            gRecordSent = 0
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Date chunking takes precedence: when it is set, no record count is requested at all.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()

            End If

            GetRecordCount(TableNameQB, qbTableName.BillPaymentCreditCard)
            ' A count of "0" skips the query and falls through to the warning checks, which return
            ' True.
            If gRetCount = "0" Then
            Else
                ' If gRetCount is not an integer, or the total fits in one query, control falls
                ' through to the single request below.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        End If
                        Return PopulateBlock()
                    End If

                End If
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.BillPaymentCreditCard)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "BillPaymentCreditCard: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' GetAttributes reads the reply and sets gStatusCode and gStatusMessage, which the
                ' checks below depend on.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "BillPaymentCreditCard: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, "", False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' In "del" mode, when the table has no records, it is either recreated or
                    ' emptied. This happens only after a successful query, so a failed query
                    ' leaves the table as it was.
                    If (gAppendData = "del") And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf (gAppendData = "del") And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating BillPaymentCreditCard Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The progress total is reset to the number of records actually parsed, which
                    ' may differ from the earlier count.
                    gtotalRecord = billPaymentCreditCardList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(billPaymentCreditCardList)
                    Return True
                End If
            End If

            ' Any status other than "0" or "-1" lands here and is logged only as a warning, so the
            ' overall result still counts as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "BillPaymentCreditCard is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate BillPaymentCreditCard Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating BillPaymentCreditCard  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "PopulateBlockDateInChunk"
    ''' <summary>
    ''' Splits the scheduled period into consecutive date ranges and runs one query per range. The
    ''' table is prepared and the connection opened once, before the loop.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If (gAppendData = "del") And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCreditCard Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating BillPaymentCreditCard Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim toDate As String = ""
            Dim daynumber As Long = gTask.NumberOfDayInChunk
            Dim dateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro
            Dim FromDate As String = gTask.FromDate
            Dim toDateSchedule As String = gTask.ToDate
            ' Date macros other than All and Custom are turned into concrete dates, overwriting
            ' both FromDate and the scheduled end.
            If dateMacro <> Enumerations.qbReportDateMacro.All And dateMacro <> Enumerations.qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(dateMacro, FromDate, toDateSchedule)

            End If


            Do

                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                gResponse = ""
                ' The range end is FromDate plus NumberOfDayInChunk days. With 30, a range
                ' starting on day 1 ends on day 31, so each range spans 31 days inclusive.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, daynumber, CDate(FromDate)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.BillPaymentCreditCard, FromDate, toDate, toDateSchedule)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' A failed range ("-1") ends the populate. Any other status but "0" is skipped,
                ' and the loop moves on to the next range.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "BillPaymentCreditCard: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, "", False)
                    If billPaymentCreditCardList.Count > 0 Then
                        ' When a range returned rows, the progress total becomes the running count
                        ' of rows added and updated so far.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If

                    SendResponseToDatabase(billPaymentCreditCardList)

                End If
                ' The loop stops once a range reaches the scheduled end. The last range's query
                ' stops at ToDate.
                If DateTime.Parse(toDate) >= DateTime.Parse(toDateSchedule) Then
                    Return True
                End If
                ' The next range starts the day after the previous end, so consecutive ranges
                ' neither overlap nor leave a gap.
                FromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, (DateTime.Parse(toDate))).ToString)

            Loop

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkBillPaymentCreditCard  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "PopulateBlockMultiThreat"
    ''' <summary>
    ''' Writer side of the pipeline. rowsLeft starts at the record count and drops by one page size
    ''' for each page written.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim rowsLeft As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mBillPaymentCreditCardParsedQueue = New Queue(Of List(Of BillPaymentCreditCard))
            mRecordCount = 0

            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If (gAppendData = "del") And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The fetch thread starts before the connection opens, so QuickBooks fetching overlaps
            ' the database setup.
            Dim fetchThread As New Threading.Thread(AddressOf GetRecordsFromQb)
            fetchThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCreditCard Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
' Polling loop built from GoTo jumps. It ends when the fetch thread is finished and the queue is
' empty, on cancel, or when the condition at the bottom fails.
waitForPage:
            If gCancel Then
                ' The abort surfaces inside GetRecordsFromQb as a "Thread was being aborted"
                ' exception, which that method exits on without logging.
                fetchThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Once the fetch thread has ended and its last page is taken, the loop ends.
            If Not fetchThread.IsAlive AndAlso mBillPaymentCreditCardParsedQueue.Count = 0 Then Return True
            If mBillPaymentCreditCardParsedQueue.Count = 0 Then
                GoTo waitForPage
            Else
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    fetchThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The decrement uses the configured page size, not the actual page length. With a
                ' total of 2500 and pages of 1000, rowsLeft is -500 after three pages.
                rowsLeft -= gTask.AmountRecordsPerQuery
                ' Locked because the fetch thread may be enqueuing at the same moment.
                SyncLock mBillPaymentCreditCardParsedQueue
                    billPaymentCreditCardList = mBillPaymentCreditCardParsedQueue.Dequeue
                End SyncLock

                SendResponseToDatabase(billPaymentCreditCardList)
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
            End If
            ' Another pass is needed while rows are still expected, the fetch thread runs, or
            ' pages are still queued.
            If rowsLeft > 0 OrElse fetchThread.IsAlive OrElse mBillPaymentCreditCardParsedQueue.Count > 0 Then
                GoTo waitForPage
            End If

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat BillPaymentCreditCard  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Producer side of the pipeline. The local list shadows the field of the same name, so this
    ''' thread never touches the writer's list.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim billPaymentCreditCardList As New List(Of BillPaymentCreditCard)
        Try
            ' The first call starts a QuickBooks iterator, with no iterator ID. It sets gResponse,
            ' gRetCount, gIteratorRemainingCount and gIteratorID for the calls that follow.
            GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, True, "")

            mResponseQueue.Enqueue(gResponse)
            ' The total is the first page plus the records the iterator still holds. For example,
            ' 1000 returned with 1500 remaining gives 2500.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, mResponseQueue.Dequeue, False)
            SyncLock mBillPaymentCreditCardParsedQueue
                mBillPaymentCreditCardParsedQueue.Enqueue(billPaymentCreditCardList)
            End SyncLock

            ' A new list is started after the hand-off, so the list already queued for the writer
            ' is not changed.
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If
            ' mRecordCount grows by each reply's returned count until it reaches the total, or
            ' a reply comes back empty.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If
                ' Throttle that keeps this thread from running too far ahead of parsing.
                While mResponseQueue.Count > 10
                    Sleep(100)
                End While

                ' Continues the same iterator using the ID saved from the previous reply.
                GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)


                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, mResponseQueue.Dequeue, False)
                SyncLock mBillPaymentCreditCardParsedQueue
                    mBillPaymentCreditCardParsedQueue.Enqueue(billPaymentCreditCardList)
                End SyncLock
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' An abort from the writer or a cancel ends the thread quietly. Any other error is
            ' logged, and once the thread ends the writer stops after the queue drains.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then

                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb BillPaymentCreditCard  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub
#End Region

End Class
