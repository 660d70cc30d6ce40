' Pulls invoice records from QuickBooks through shared global request and response state, parses
' each response into Invoice lists with WalkInvoiceQueryRs, and writes them to the invoice,
' invoicelineret and invoicelinegroupret database tables. Populate is the entry point. It picks
' date-chunked queries, a single query, or paged queries by comparing the QuickBooks record count
' with the task's per-query amount. In the paged multithreaded path, GetRecordsFromQb runs on a
' worker thread and fills mInvoiceParsedQueue, while PopulateBlockMultiThreat drains that queue on
' the calling thread. Progress and cancellation go out through the class events, and gCancel is
' polled between steps.
Imports Enumerations
Imports System.Threading

Partial Public Class Invoices
    ''' <summary>
    ''' Holds the batch currently being parsed or sent. Each populate path assigns a new list
    ''' instead of clearing the old one.
    ''' </summary>
    Public invoiceList As New List(Of Invoice)
    Public invoiceListToUpd As New List(Of Invoice)
    Public Const TableNameQB As String = "Invoice"
    Public Const TableNameDB As String = "invoice"
    Public Const EnumTableName As qbTableName = qbTableName.Invoice
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' Records received so far in the paged path. GetRecordsFromQb compares it with gtotalRecord to
    ''' decide when to stop asking for pages.
    ''' </summary>
    Private mRecordCount As Integer = 0
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler
    ''' <summary>
    ''' Raw QuickBooks responses. GetRecordsFromQb enqueues each response and dequeues it for
    ''' parsing right away.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the worker thread and PopulateBlockMultiThreat. Both sides lock the queue
    ''' object itself around Enqueue and Dequeue.
    ''' </summary>
    Private mInvoiceParsedQueue As New Queue(Of List(Of Invoice))

    ''' <summary>
    ''' Returns True on success, and also when QuickBooks finds no rows or returns an unrecognised
    ''' status; only a warning is logged in those cases. Returns False on cancel, a "-1" status, an
    ''' empty response, a missing database connection or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Invoice Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Invoice Table.")
            gRecordSent = 0
            invoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Date chunking takes priority over count-based paging and skips the record-count
            ' query entirely.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' GetRecordCount leaves the count in gRetCount as a string. "0" falls straight through
            ' to the warning block at the end, which still returns True.
            GetRecordCount(TableNameQB, qbTableName.Invoice)
            If gRetCount = "0" Then
            Else
                ' An unparseable count, or one at or below AmountRecordsPerQuery, leads to a
                ' single request for the whole table. For example, 800 records at 1000 per query
                ' is one request, while 2500 goes to a paged path.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading = True Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.Invoice)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response means the request itself failed, so the status message is
                ' logged as an error.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Invoice: " + gStatusMessage, gMyName, False)
                    Return False
                Else
                    GetAttributes(TableNameQB)
                    ' "-1" is a failure and "0" is success. Any other status code skips both
                    ' branches, reaches the warning block below, and returns True.
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "Invoice: " + gStatusMessage, gMyName, False)
                        Return False
                    ElseIf gStatusCode = "0" Then
                        TracePopulateSave(TableNameQB, "")
                        WalkInvoiceQueryRs(invoiceList, "", False, False)
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' In "del" mode, and only when gTableHasRecords is False, the parent table
                        ' and its two line tables are either recreated or emptied together. That
                        ' keeps line rows from surviving without their invoice.
                        If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                            DeleteRecordFromDB("invoicelineret", True)
                            DeleteRecordFromDB("invoicelinegroupret", True)
                        End If
                        If OpenDatabaseConnection() = False Then
                            glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        Else
                            ' Progress is measured against the parsed invoice count, not the count
                            ' QuickBooks reported.
                            gtotalRecord = invoiceList.Count
                            gRecordSent = 0
                            SendResponseToDatabase(invoiceList)
                            Return True
                        End If
                    End If
                End If
            End If
            ' Exact match on QuickBooks' no-match message. Both branches return True; only the log
            ' text differs.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Invoice Table. " + gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Invoice  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the task's date range in windows of NumberOfDayInChunk days and sends one request per
    ''' window. Each window is written to the database before the next request. Table preparation
    ''' and the connection happen once, before the loop.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            invoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("invoicelineret", True)
                DeleteRecordFromDB("invoicelinegroupret", True)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Invoice Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim tDateEnd As String = ""
            Dim numberOfDaysInChunk As Long = gTask.NumberOfDayInChunk
            Dim dateMacro As qbReportDateMacro = gTask.DateMacro
            Dim tTaskDateStart As String = gTask.FromDate
            Dim tTaskDateEnd As String = gTask.ToDate
            ' Custom and All keep the task's own FromDate and ToDate. Any other macro replaces
            ' both.
            If dateMacro <> qbReportDateMacro.Custom And dateMacro <> qbReportDateMacro.All Then FromDataMacroToDateRange(dateMacro, tTaskDateStart, tTaskDateEnd)
            Do
                invoiceList = New List(Of Invoice)
                gResponse = ""
                ' Window end is the start plus NumberOfDayInChunk days. With 30-day chunks
                ' starting on day D, the window ends on D+30 and the next one starts on D+31, so
                ' windows do not share a day.
                tDateEnd = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, numberOfDaysInChunk, DateTime.Parse(tTaskDateStart)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.Invoice, tTaskDateStart, tDateEnd, tTaskDateEnd)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)

                ' A "-1" status aborts the whole run. Any other non-zero code skips writing this
                ' window but keeps looping to the next one.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Invoice: " + gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkInvoiceQueryRs(invoiceList, "", False, False)
                    If invoiceList.Count > 0 Then
                        ' Progress total becomes the running added-plus-updated count from
                        ' GlobalVariable, not this window's size.
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    End If
                    SendResponseToDatabase(invoiceList)
                End If
                ' The loop stops once a window's end reaches or passes the task end date, so the
                ' last window can extend past tTaskDateEnd.
                If DateTime.Parse(tDateEnd) < DateTime.Parse(tTaskDateEnd) Then
                    tTaskDateStart = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(tDateEnd)).ToString)
                Else
                    Return True
                End If
            Loop

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkInvoice  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads batches from the queue filled by GetRecordsFromQb and sends each one to the database.
    ''' recordsLeft starts from the count found in Populate.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim tDateEnd As String = ""
        ' Taken from gtotalRecord at entry, which is the count parsed in Populate. The worker
        ' later overwrites gtotalRecord, but recordsLeft does not follow that change.
        Dim recordsLeft As Integer = gtotalRecord
        Try
            ' Fresh queues for each run, so batches left over from an earlier run are never sent.
            mResponseQueue = New Queue(Of String)
            mInvoiceParsedQueue = New Queue(Of List(Of Invoice))
            mRecordCount = 0
            invoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("invoicelineret", True)
                DeleteRecordFromDB("invoicelinegroupret", True)
            End If
            ' Deleted transactions are handled before the worker starts fetching.
            If gHandlesDeletedTxnFromQB = True Then HandlesDeletedTxnFromQB()
            ' The worker starts before the database connection opens, so QuickBooks fetching
            ' overlaps with connecting.
            Dim tThreadGetRecord As New Thread(AddressOf GetRecordsFromQb)
            tThreadGetRecord.Start()
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            Do
                If gCancel = True Then
                    Try
                        ' Abort errors are swallowed here. The worker's own catch treats an abort
                        ' or gCancel as a silent exit.
                        tThreadGetRecord.Abort()
                    Catch ex As Exception

                    End Try
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty queue just polls again, and cancellation is checked on every pass.
                ' Once the reader thread has ended and its last batch is taken, the loop ends.
                If Not tThreadGetRecord.IsAlive AndAlso mInvoiceParsedQueue.Count = 0 Then Exit Do
                ' An empty queue restarts the loop at once with no pause and skips the recordsLeft
                ' check below.
                If mInvoiceParsedQueue.Count = 0 Then
                    Continue Do
                Else
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        Try
                            tThreadGetRecord.Abort()
                        Catch ex As Exception

                        End Try
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' With 2500 records and 1000 per query, recordsLeft goes 1500, 500, -500, so
                    ' the loop exits after three batches.
                    recordsLeft = recordsLeft - gTask.AmountRecordsPerQuery

                    SyncLock mInvoiceParsedQueue
                        invoiceList = mInvoiceParsedQueue.Dequeue
                    End SyncLock
                    ' Gathers the item ListID of every line across the batch into
                    ' gTxnLineItemIDKEY. The Contains check keeps each ID in the list only once.
                    For Each tInvoice As Invoice In invoiceList
                        For Each tInvoiceLineRet As InvoiceLineRet In tInvoice.invoiceLineRetList
                            If Not gTxnLineItemIDKEY.Contains(tInvoiceLineRet.ItemRef_ListID) Then
                                gTxnLineItemIDKEY.Add(tInvoiceLineRet.ItemRef_ListID)
                            End If
                        Next
                    Next
                    SendResponseToDatabase(invoiceList)
                    invoiceList = New List(Of Invoice)
                End If
                ' All three conditions must hold. A live worker or a waiting batch keeps the loop
                ' running even after recordsLeft drops to zero or below.
                If recordsLeft <= 0 AndAlso Not tThreadGetRecord.IsAlive AndAlso mInvoiceParsedQueue.Count = 0 Then Exit Do
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Invoice  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Worker thread body. The first request starts a QuickBooks iterator, and later requests
    ''' continue it through gIteratorID. Refresh tasks use the refresh variant throughout. When the
    ''' method returns, the thread ends, which lets the consumer loop finish once the queue is
    ''' empty.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tInvoiceList As New List(Of Invoice)
        Try
            If gTask.Operation = TaskOperation.Refresh Then
                GetRecordAndDataStartRefresh(TableNameQB, qbTableName.Invoice, True, "")
            Else
                GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, True, "")
            End If
            mResponseQueue.Enqueue(gResponse)
            ' Total is the first page's count plus the iterator's remaining count. A first page of
            ' 1000 with 1500 remaining gives 2500; mRecordCount starts at 1000, so two more pages
            ' are needed.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkInvoiceQueryRs(tInvoiceList, mResponseQueue.Dequeue, False, False)
            SyncLock mInvoiceParsedQueue
                mInvoiceParsedQueue.Enqueue(tInvoiceList)
            End SyncLock
            tInvoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                Return
            End If
            Do While mRecordCount < gtotalRecord

                If gCancel = True Then
                    Return
                End If
                ' Waits while more than ten raw responses are pending.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                If gTask.Operation = TaskOperation.Refresh Then
                    GetRecordAndDataStartRefresh(TableNameQB, qbTableName.Invoice, False, gIteratorID)
                Else
                    GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, False, gIteratorID)
                End If
                mResponseQueue.Enqueue(gResponse)
                tInvoiceList = New List(Of Invoice)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkInvoiceQueryRs(tInvoiceList, mResponseQueue.Dequeue, False, False)
                SyncLock mInvoiceParsedQueue
                    mInvoiceParsedQueue.Enqueue(tInvoiceList)
                End SyncLock
                ' The loop ends once the returned counts add up to the total from the first
                ' response, or when a page comes back empty.
                mRecordCount = mRecordCount + Integer.Parse(gRetCount)
                ' An empty page ends the loop even if the counts have not reached the total, so
                ' the loop cannot spin on a stalled iterator.
                If Integer.Parse(gRetCount) = 0 Then Exit Do
            Loop
        Catch ex As Exception
            ' Aborts and cancellations exit quietly. Any other error is logged and recorded, and
            ' then the thread ends.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Invoice  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub
End Class
