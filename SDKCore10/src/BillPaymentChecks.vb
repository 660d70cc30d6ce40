' Copies BillPaymentCheck records from QuickBooks into a database table. Populate checks for
' cancellation and then picks one of four paths. It walks a date range in day chunks when the task
' sets a chunk size. When the record count exceeds the per-query amount, it pages the records,
' either through a worker thread or through PopulateBlock. Otherwise it sends one request and
' writes the parsed list at once. The request helpers report results through shared globals such
' as gResponse, gStatusCode, gRetCount and gtotalRecord, so each method reads them right after the
' call that sets them.
Imports System.Threading
Imports Enumerations

Partial Public Class BillPaymentChecks
    ''' <summary>
    ''' Working list that WalkBillPaymentCheckQueryRs fills and SendResponseToDatabase consumes;
    ''' every populate path replaces it with a new list before filling it, so records from an
    ''' earlier run or chunk are not sent twice.
    ''' </summary>
    Public billPaymentCheckList As New List(Of BillPaymentCheck)
    Public billPaymentCheckListToUpd As New List(Of BillPaymentCheck)

    ''' <summary>
    ''' The QuickBooks object name is used for requests, tracing and error reports, while the
    ''' lowercase database name below is used for creating and clearing the table.
    ''' </summary>
    Public Const TableNameQB As String = "BillPaymentCheck"

    Public Const TableNameDB As String = "billpaymentcheck"

    Public Const EnumTableName As qbTableName = qbTableName.BillPaymentCheck

    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True
    Public Const FullPopulate = True

    Public Const RefreshAllows = True


    ''' <summary>
    ''' StatusEvent carries progress text, and CancelEvent is raised whenever a run stops because
    ''' gCancel is set or no database connection could be opened.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler


    ''' <summary>
    ''' Holds raw response text between fetching and parsing on the worker thread; while more than
    ''' 10 responses are waiting, the worker holds off further requests.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Running total of records the worker has received so far, compared against gtotalRecord to
    ''' decide when paging is finished.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Each element is one parsed page; the worker enqueues and the writing loop dequeues, both
    ''' inside a SyncLock on this queue.
    ''' </summary>
    Private mBillPaymentCheckParsedQueue As New Queue(Of List(Of BillPaymentCheck))

    ''' <summary>
    ''' Returns True on success and also when the table is empty, unsupported or otherwise not
    ''' populated (only a warning is logged); returns False on cancellation, an empty response,
    ''' status -1, a missing database connection or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating BillPaymentCheck Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating BillPaymentCheck Table.")
            gRecordSent = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date chunking takes precedence, so no record count is requested when a chunk size is
            ' set.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            GetRecordCount(TableNameQB, EnumTableName)
            ' A zero count skips all querying and falls through to the message checks below, which
            ' return True.
            If gRetCount = "0" Then

            Else
                ' If the count does not parse, or does not exceed the per-query amount, everything
                ' comes from one request; e.g. 80 records with 100 per query use the single
                ' request, while 250 records switch to paging.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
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

                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False

                End If

                ' An empty response means the request failed, and gStatusMessage carries the
                ' reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                    Return False
                End If


                ' GetAttributes sets gStatusCode and gStatusMessage from the response, which the
                ' checks below depend on.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Status codes other than 0 and -1 drop through to the warning checks, which still
                ' return True.
                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB, "")

                    WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The table is prepared only in "del" mode when gTableHasRecords is False: it
                    ' is recreated when building from scratch, otherwise its rows are deleted.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is replaced by the number of records actually parsed, which can
                    ' differ from the earlier count query.
                    gtotalRecord = billPaymentCheckList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(billPaymentCheckList)
                    Return True
                End If
            End If

            ' The exact QuickBooks message for an empty result is treated as a normal empty table
            ' rather than a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "BillPaymentCheck is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate BillPaymentCheck Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prepares the table and opens the connection once, then requests, parses and writes one date
    ''' window at a time until the window reaches the end date.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)


            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating BillPaymentCheck Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim ToDate As String = ""
            Dim DayInTheChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro
            Dim FromDate As String = gTask.FromDate
            Dim EndDate As String = gTask.ToDate

            ' For a macro other than All or Custom, the range comes from FromDataMacroToDateRange
            ' rather than from the task's dates.
            If DateMacro <> qbReportDateMacro.All And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, FromDate, EndDate)
            End If

            ' Request the Date chunk from QuickBooks.
            Do While True

                billPaymentCheckList = New List(Of BillPaymentCheck)

                gResponse = ""
                ' Window end is FromDate plus the chunk size; e.g. with a 30-day chunk and
                ' FromDate 1 Jan, ToDate is 31 Jan, and the next window starts 1 Feb so the
                ' boundary day is not requested twice.
                ToDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, DayInTheChunk, Date.Parse(FromDate)).ToString())

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, FromDate, ToDate, EndDate)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                GetAttributes(TableNameQB)
                ' Status -1 aborts the whole run, while any other non-zero code skips this window
                ' and the loop moves on to the next one.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")


                    WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)

                    If billPaymentCheckList.Count > 0 Then
                        ' For a non-empty window, gtotalRecord becomes the rows added plus updated
                        ' so far rather than this window's size.
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    End If
                    SendResponseToDatabase(billPaymentCheckList)
                End If

                ' The loop stops once a window's ToDate is on or after EndDate; e.g. with EndDate
                ' 15 Feb, the window 1 Feb to 3 Mar is the last one requested.
                If Date.Parse(ToDate) < Date.Parse(EndDate) Then
                    FromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(ToDate)).ToString())
                Else
                    Return True
                End If
            Loop
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkBillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    Private Function PopulateBlockMultiThreat()
        ' Starts from the count query's total and drops by the per-query amount for each page
        ' written; e.g. 250 records at 100 per query reach -50 after three pages.
        Dim totalRecordCount As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mBillPaymentCheckParsedQueue = New Queue(Of List(Of BillPaymentCheck))
            mRecordCount = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' The worker starts fetching before the database connection is opened, so requests
            ' overlap the connection setup.
            Dim queryExecuter As New Thread(AddressOf GetRecordsFromQb)
            queryExecuter.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            Do

                If gCancel Then
                    ' Abort stops the worker; its handler recognises the abort message and returns
                    ' without logging an error.
                    queryExecuter.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Once the reader thread has ended and its last page is taken, the loop ends.
                If Not queryExecuter.IsAlive AndAlso mBillPaymentCheckParsedQueue.Count = 0 Then Exit Do
                ' When no page is ready yet, the loop checks again straight away without waiting.
                If mBillPaymentCheckParsedQueue.Count = 0 Then Continue Do
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    queryExecuter.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                totalRecordCount -= gTask.AmountRecordsPerQuery
                ' Dequeue is done under the same lock the worker uses for Enqueue, so a page is
                ' never taken while it is being added.
                SyncLock mBillPaymentCheckParsedQueue
                    billPaymentCheckList = mBillPaymentCheckParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(billPaymentCheckList)
                billPaymentCheckList = New List(Of BillPaymentCheck)
            Loop While totalRecordCount > 0 OrElse queryExecuter.IsAlive OrElse mBillPaymentCheckParsedQueue.Count > 0

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. The first request starts a QuickBooks iterator, and its returned
    ''' count plus remaining count sets gtotalRecord; e.g. 100 returned and 150 remaining gives 250,
    ''' with mRecordCount at 100. Later requests continue the iterator until mRecordCount reaches
    ''' that total.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim parsedBillPaymentCheckList As New List(Of BillPaymentCheck)
        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' Each raw response passes through mResponseQueue, is traced, and is then parsed into
            ' a new page list before it is handed to the writer.
            mResponseQueue.Enqueue(gResponse)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkBillPaymentCheckQueryRs(parsedBillPaymentCheckList, mResponseQueue.Dequeue(), False, False)
            SyncLock mBillPaymentCheckParsedQueue
                mBillPaymentCheckParsedQueue.Enqueue(parsedBillPaymentCheckList)
            End SyncLock
            parsedBillPaymentCheckList = New List(Of BillPaymentCheck)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If

            ' Pages are fetched until the returned counts add up to the total set from the first
            ' response, or a page comes back empty.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If

                ' Waits in 100 ms steps while more than 10 raw responses are queued.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While

                ' Continuation requests pass the iterator ID that the previous response left in
                ' gIteratorID.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                parsedBillPaymentCheckList = New List(Of BillPaymentCheck)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkBillPaymentCheckQueryRs(parsedBillPaymentCheckList, mResponseQueue.Dequeue(), False, False)
                SyncLock mBillPaymentCheckParsedQueue
                    mBillPaymentCheckParsedQueue.Enqueue(parsedBillPaymentCheckList)
                End SyncLock
                ' Stops when a page returns zero records, so a total that is never reached cannot
                ' cause endless requests.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' An abort or a cancellation ends the worker quietly; only other exceptions are logged
            ' and recorded as errors.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

End Class
