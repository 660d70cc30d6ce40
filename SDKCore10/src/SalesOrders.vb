' Loads sales orders from QuickBooks into the salesorder table and its two line tables,
' salesorderlineret and salesorderlinegroupret. Populate is the entry point and picks one of three
' routes: date windows when the task sets NumberOfDayInChunk, paged fetching when the record count
' exceeds AmountRecordsPerQuery, or otherwise a single request. The paged multithreaded route
' pairs PopulateBlockMultiThreat with a background GetRecordsFromQb; the fetch thread parses pages
' into mSalesOrderParsedQueue and the calling thread dequeues and writes them. Every route
' prepares the tables, opens the database connection, parses responses with WalkSalesOrderQueryRs
' and hands each list to SendResponseToDatabase. The routes share state through globals such as
' gResponse, gStatusCode, gRetCount, gtotalRecord and gCancel, and gCancel is checked between
' steps so a cancel raises CancelEvent and returns False.
Imports Enumerations
Imports System.Threading
Partial Public Class SalesOrders

    ''' <summary>
    ''' Holds the batch currently being parsed and sent; each populate route gives it a fresh list
    ''' before querying, and the multithreaded route replaces it with every dequeued batch.
    ''' </summary>
    Public salesOrderList As List(Of SalesOrder)
    Public salesOrderListToUpd As List(Of SalesOrder)
    ''' <summary>
    ''' TableNameQB is the name handed to the query, trace and error routines, while TableNameDB is
    ''' the database table name used when the table is created or emptied.
    ''' </summary>
    Public Const TableNameQB As String = "SalesOrder"
    Public Const TableNameDB As String = "salesorder"
    Public Const EnumTableName As qbTableName = qbTableName.SalesOrder
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
#Region "Constructor"
    ''' <summary>
    ''' Gives each collection an empty instance and zeroes the counter; the populate routes replace
    ''' these again at the start of each run.
    ''' </summary>
    Public Sub New()
        salesOrderList = New List(Of SalesOrder)
        salesOrderListToUpd = New List(Of SalesOrder)
        mRecordCount = 0
        mResponseQueue = New Queue(Of String)
        mSalesOrderParsedQueue = New Queue(Of List(Of SalesOrder))
    End Sub
#End Region
#Region "Populate Routine"
    Event ChildRecordEvent As ChildRecordEventEventHandler
    Event ChildTableEvent As ChildTableEventEventHandler
    ''' <summary>
    ''' Running count of records returned by the fetch thread; the block routes reset it to 0, and
    ''' GetRecordsFromQb compares it with gtotalRecord to decide when to stop fetching.
    ''' </summary>
    Private mRecordCount As Integer
    ''' <summary>
    ''' Returns False on cancel, an empty response, status -1, no database connection or an
    ''' exception; a zero count or any other non-zero status only logs a warning and returns True.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating SalesOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesOrder Table.")
            gRecordSent = 0
            salesOrderList = New List(Of SalesOrder)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Date-window mode takes precedence, so no record count is queried at all when the
            ' task sets a day count.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' The count comes back as text in gRetCount; "0" skips straight to the warning branch
            ' at the end, where the wording depends on gStatusMessage.
            Call GetRecordCount(TableNameQB, qbTableName.SalesOrder)
            If gRetCount = "0" Then
            Else
                ' A count that is not an integer, or one at or below the page size, falls through
                ' to the single request below; with 1000 per query, 800 records use one request
                ' and 2500 go to a block route.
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
                    Return False
                End If
                Call SendRequestToQB(TableNameQB, qbTableName.SalesOrder)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse after the request counts as failure and is logged with
                ' gStatusMessage.
                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' After GetAttributes the status is read through gStatusCode: "-1" fails, "0"
                ' parses and sends, and any other code falls to the warning branch and still
                ' returns True.
                Call GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    Call TracePopulateSave(TableNameQB, "")
                    ' Fills salesOrderList from the response; the multithreaded route instead
                    ' passes each response text explicitly.
                    Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Only in "del" mode with gTableHasRecords false are all three tables touched:
                    ' rebuilt when building from scratch, otherwise emptied. Here this happens
                    ' after the query, whereas the other routes do it before querying.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        Call DeleteRecordFromDB(TableNameDB, True)
                        Call DeleteRecordFromDB("salesorderlineret", True)
                        Call DeleteRecordFromDB("salesorderlinegroupret", True)
                    End If
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is reset to the parsed count so that progress reflects the records
                    ' actually sent.
                    gtotalRecord = salesOrderList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(salesOrderList)
                    Return True
                End If
            End If
            ' The exact message text is compared, so any other wording falls to the generic
            ' warning; both branches return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate SalesOrder Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating SalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Walks the task's date range in windows of NumberOfDayInChunk days, one query per window;
    ''' tables are prepared and the connection opened once, before the loop.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean


        Try

            gRecordSent = 0
            mRecordCount = 0
            salesOrderList = New List(Of SalesOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                Call DeleteRecordFromDB(TableNameDB, True)
                Call DeleteRecordFromDB("salesorderlineret", True)
                Call DeleteRecordFromDB("salesorderlinegroupret", True)
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating SalesOrder Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim toDate As String = ""
            Dim gNumberOfDayInChunk As Long = gTask.NumberOfDayInChunk
            Dim dateMacro As qbReportDateMacro = gTask.DateMacro
            Dim fromDatetxt As String = gTask.FromDate
            Dim toDateTxt As String = gTask.ToDate

            ' All and Custom use the task's FromDate and ToDate as given; other macros are passed
            ' through FromDataMacroToDateRange first.
            If dateMacro <> qbReportDateMacro.All And dateMacro <> qbReportDateMacro.Custom Then
                Call FromDataMacroToDateRange(dateMacro, fromDatetxt, toDateTxt)
            End If

            Do
                salesOrderList = New List(Of SalesOrder)
                gResponse = ""
                ' A window ends N days after its start and the next one begins the day after; with
                ' N = 30, a window starting on day 0 ends on day 30 and the next starts on day 31,
                ' so each window covers N + 1 days.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, gNumberOfDayInChunk, DateTime.Parse(fromDatetxt)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Both the window end and the overall end are passed to the request.
                Call SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.SalesOrder, fromDatetxt, toDate, toDateTxt)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    Call TracePopulateSave(TableNameQB, "")
                    Call WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                    ' The progress total comes from the added and updated row counters, not from
                    ' the size of this window.
                    If salesOrderList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    ' Sent even when the window returned nothing; a status other than "0" or "-1"
                    ' sends nothing and moves on to the next window.
                    SendResponseToDatabase(salesOrderList)
                End If
                ' The loop stops once a window's end reaches or passes ToDate. The last window's
                ' query stops at ToDate.
                If DateTime.Parse(toDate) < DateTime.Parse(toDateTxt) Then
                    fromDatetxt = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(toDate)).ToString)
                Else
                    Return True
                End If

            Loop

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkSalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs the consumer side of the paged fetch; btotalRecord keeps the count known at the start,
    ''' because the fetch thread overwrites gtotalRecord.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim btotalRecord As Integer = gtotalRecord

        Try
            mResponseQueue = New Queue(Of String)
            mSalesOrderParsedQueue = New Queue(Of List(Of SalesOrder))
            mRecordCount = 0
            salesOrderList = New List(Of SalesOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                Call DeleteRecordFromDB(TableNameDB, True)
                Call DeleteRecordFromDB("salesorderlineret", True)
                Call DeleteRecordFromDB("salesorderlinegroupret", True)
            End If
            HandlesDeletedTxnFromQB()
            ' The fetch thread starts before the connection is opened, so the first query overlaps
            ' with connection setup.
            Dim aThread As New System.Threading.Thread(AddressOf GetRecordsFromQb)
            aThread.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            Do While True
                ' This waits by polling until a parsed batch is queued. Cancelling aborts the
                ' fetch thread; once that thread has ended and its last batch is taken, the
                ' population is done.
                Do
                    If gCancel Then
                        aThread.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If Not aThread.IsAlive AndAlso mSalesOrderParsedQueue.Count = 0 Then Return True
                Loop While mSalesOrderParsedQueue.Count = 0
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    aThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each dequeued batch counts as one full page, and the loop ends once the
                ' countdown reaches zero or below and the fetch thread has ended with nothing
                ' left queued. For example, 2500 records at 1000 per query
                ' gives 2500, 1500, 500 and then -500, so three batches are sent.
                btotalRecord = btotalRecord - gTask.AmountRecordsPerQuery
                SyncLock mSalesOrderParsedQueue
                    salesOrderList = mSalesOrderParsedQueue.Dequeue()
                End SyncLock
                ' Each line's ItemRef_ListID is added to gTxnLineItemIDKEY once; the Contains
                ' check keeps it free of duplicates, at a linear cost per lookup.
                For Each oSalesOrder In salesOrderList
                    For Each oSalesOrderLineRet In oSalesOrder.salesOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(oSalesOrderLineRet.ItemRef_ListID) Then gTxnLineItemIDKEY.Add(oSalesOrderLineRet.ItemRef_ListID)
                    Next
                Next
                SendResponseToDatabase(salesOrderList)
                ' A fresh list ensures the batch just sent is not reused when the next one is
                ' dequeued.
                salesOrderList = New List(Of SalesOrder)
                If btotalRecord <= 0 AndAlso Not aThread.IsAlive AndAlso mSalesOrderParsedQueue.Count = 0 Then Exit Do
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat SalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Raw response texts; in the shown code only the fetch thread uses it, enqueueing each
    ''' response and dequeuing it right after parsing.
    ''' </summary>
    Private mResponseQueue As Queue(Of String)
    ''' <summary>
    ''' Shared between the fetch thread and the consumer; Enqueue and Dequeue run under SyncLock on
    ''' the queue itself, while the polling loops read Count outside the lock.
    ''' </summary>
    Private mSalesOrderParsedQueue As Queue(Of List(Of SalesOrder))
    ''' <summary>
    ''' Runs on the background thread: the first call with True and an empty ID opens the query,
    ''' later calls pass gIteratorID to continue it, and Refresh tasks use the Refresh variant
    ''' throughout.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim aSalesOrderList = New List(Of SalesOrder)
        Try
            If gTask.Operation = TaskOperation.Refresh Then
                Call GetRecordAndDataStartRefresh(TableNameQB, qbTableName.SalesOrder, True, "")
            Else
                Call GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, True, "")
            End If

            mResponseQueue.Enqueue(gResponse)
            ' The expected total is the first page plus gIteratorRemainingCount; with 1000
            ' returned and 1500 remaining, the total is 2500 and fetching continues while
            ' mRecordCount is below 2500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek hands the trace a copy of the text before Dequeue passes the same response to
            ' the parser.
            Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            Call WalkSalesOrderQueryRs(aSalesOrderList, mResponseQueue.Dequeue, False, False)
            SyncLock mSalesOrderParsedQueue
                mSalesOrderParsedQueue.Enqueue(aSalesOrderList)
            End SyncLock
            aSalesOrderList = New List(Of SalesOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If

            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If
                ' Waits in 100 ms steps while more than 10 raw responses are pending.
                Do While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                If gTask.Operation = TaskOperation.Refresh Then
                    Call GetRecordAndDataStartRefresh(TableNameQB, qbTableName.SalesOrder, False, gIteratorID)
                Else
                    Call GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, False, gIteratorID)
                End If
                mResponseQueue.Enqueue(gResponse)
                aSalesOrderList = New List(Of SalesOrder)
                Call TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                Call WalkSalesOrderQueryRs(aSalesOrderList, mResponseQueue.Dequeue, False, False)
                SyncLock mSalesOrderParsedQueue
                    mSalesOrderParsedQueue.Enqueue(aSalesOrderList)
                End SyncLock
                ' The fetch loop stops when the running count of returned records reaches the
                ' total worked out from the first page, or when a page comes back empty.
                mRecordCount = mRecordCount + Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do
            Loop
        Catch ex As Exception
            ' An abort from the consumer, or a cancel, ends the thread quietly; other errors are
            ' logged and recorded, and the thread then ends, which the consumer detects through
            ' IsAlive.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub
#End Region
End Class
