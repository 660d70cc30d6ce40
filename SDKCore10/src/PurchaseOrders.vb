' Copies purchase orders from QuickBooks into the purchaseorder table and its two line tables.
' Populate picks one path: date-window chunks when the task sets a chunk size, paged fetching (on
' a background thread or in a single thread) when the reported count exceeds the per-query amount,
' and otherwise one query. Every path prepares the target tables according to the append and
' create settings. Each path then parses responses into PurchaseOrder lists with
' WalkPurchaseOrderQueryRs and hands each list to SendResponseToDatabase. State passes through
' globals such as gResponse, gStatusCode, gRetCount, gtotalRecord and gCancel, so each call that
' sets them must come before the checks that read them.
Imports Enumerations
Imports System.Threading

Partial Public Class PurchaseOrders

#Region "Variables Declaration"
    ''' <summary>
    ''' Holds the batch currently being parsed or sent; each populate path replaces it with a new
    ''' list instead of clearing it.
    ''' </summary>
    Public purchaseOrderList As New List(Of PurchaseOrder)
    Public purchaseOrderListToUpd As New List(Of PurchaseOrder)
    Public Const TableNameQB As String = "PurchaseOrder"
    Public Const TableNameDB As String = "purchaseorder"
    Public Const EnumTableName As qbTableName = qbTableName.PurchaseOrder
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' Running count of records fetched by the paged fetch thread, compared with gtotalRecord to
    ''' decide when fetching stops; reset to zero when the chunked and threaded paths start.
    ''' </summary>
    Dim mRecordCount As Integer = 0
#End Region

#Region "Events Declaration"
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler
#End Region

#Region "POPULATE Functions"
    ''' <summary>
    ''' Returns False on cancel, an empty response, a status code of -1, no database connection or
    ''' an exception. It returns True after a successful send, and also when QuickBooks reports no
    ''' match or any other status, because those cases only log a warning.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating PurchaseOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating PurchaseOrder Table.")
            gRecordSent = 0

            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A positive chunk size takes precedence over every other path and is checked before
            ' any record count is queried.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            ' GetRecordCount leaves the count in gRetCount as a string; "0" skips straight to the
            ' warning checks at the end.
            GetRecordCount(TableNameQB, Enumerations.qbTableName.PurchaseOrder)
            If gRetCount <> "0" Then
                ' If the count is not a valid integer, the single-query path runs anyway. With
                ' AmountRecordsPerQuery at 500, a count of 1200 takes a paged path, while a count
                ' of 300 falls through to the single query.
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
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.PurchaseOrder)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means the request itself failed, and gStatusMessage carries
                ' the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "PurchaseOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' GetAttributes reads the status code and message from the response. A value of -1
                ' is an error, 0 proceeds to parsing, and any other value falls through to the
                ' warning at the end.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "PurchaseOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' With "del" mode and no existing records, the three tables are recreated when
                    ' create-from-scratch is on and emptied otherwise; in append mode they are
                    ' left alone. The same block recurs in each path so the header and line tables
                    ' stay in step.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then

                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlineret", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlinegroupret", gConnectionString)

                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("purchaseorderlineret", True)
                        DeleteRecordFromDB("purchaseorderlinegroupret", True)
                    End If

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is taken from the parsed list so that progress reported during the
                    ' send matches what is actually written.
                    gtotalRecord = purchaseOrderList.Count
                    gRecordSent = 0
                    Call SendResponseToDatabase(purchaseOrderList)
                    Return True
                End If
            End If
            ' Matches the exact message text and treats it as an empty table, so it counts as
            ' success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate PurchaseOrder Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries one date window at a time and sends each window's records before requesting the
    ''' next. This keeps each response bounded by days rather than by record count.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            purchaseOrderList = New List(Of PurchaseOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlinegroupret", gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("purchaseorderlineret", True)
                DeleteRecordFromDB("purchaseorderlinegroupret", True)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating PurchaseOrder Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim toDate As String = ""
            ' The chunk size is at least 1 here, since Populate only calls this method when it is
            ' positive.
            Dim numberOfDayInChunk = gTask.NumberOfDayInChunk
            Dim oTmp = gTask.DateMacro
            Dim fromDate = gTask.FromDate
            Dim ToDateStr = gTask.ToDate
            ' Custom and All keep the task's own dates. Any other macro overwrites fromDate
            ' and ToDateStr with its computed range.
            If oTmp <> qbReportDateMacro.Custom And oTmp <> qbReportDateMacro.All Then
                Call FromDataMacroToDateRange(oTmp, fromDate, ToDateStr)
            End If
            ' Each window runs from fromDate to fromDate plus the chunk size, and the next window
            ' starts the day after. With a chunk of 7 days starting on day 1, the windows begin on
            ' days 1, 9 and 17.
            Do While True
                purchaseOrderList = New List(Of PurchaseOrder)
                gResponse = ""
                toDate = gXmlBuilder.QBFormatDate(Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Day,
                         numberOfDayInChunk, Date.Parse(fromDate)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, Enumerations.qbTableName.PurchaseOrder, fromDate, toDate, ToDateStr)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' A -1 status aborts the whole range, while any other non-zero status skips this
                ' window and moves on to the next one.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "PurchaseOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                    ' When the window returned records, the progress total is set from the running
                    ' row counters rather than from the window's own size.
                    If purchaseOrderList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    Call SendResponseToDatabase(purchaseOrderList)
                End If

                ' The loop stops once a window's end reaches or passes the end date. The last
                ' window's query stops at it.
                If Date.Parse(toDate) >= Date.Parse(ToDateStr) Then
                    Return True
                End If
                fromDate = gXmlBuilder.QBFormatDate(Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Day,
                         1, Date.Parse(toDate)).ToString)
            Loop
        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating Block Date In ChunkPurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works as producer and consumer: a background thread fetches and parses pages into
    ''' mPurchaseOrderParsedQueue, while this thread dequeues each parsed list and writes it. It
    ''' returns True or False although it declares no return type.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim iterator As String = ""
        Dim recordsLeftToCheck = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mPurchaseOrderParsedQueue = New Queue(Of List(Of PurchaseOrder))
            mRecordCount = 0

            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlinegroupret", gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("purchaseorderlineret", True)
                DeleteRecordFromDB("purchaseorderlinegroupret", True)
            End If

            ' The fetch thread starts before the database connection opens, so fetching overlaps
            ' with connecting.
            Dim GetRecordsFromQBThread = New Thread(AddressOf GetRecordsFromQb)
            GetRecordsFromQBThread.Start()
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' recordsLeftToCheck drops by the per-query amount for each batch taken. With a total
            ' of 1200 and 500 per query, it goes 700, 200, then -300. After that only a live
            ' thread or a non-empty queue keeps the loop going.
            Do While recordsLeftToCheck > 0 OrElse GetRecordsFromQBThread.IsAlive OrElse mPurchaseOrderParsedQueue.Count > 0
                If gCancel = True Then
                    ' Aborting the fetch thread lands in its catch block, which recognises the
                    ' abort message and exits without logging an error.
                    GetRecordsFromQBThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty queue sends the loop straight back without sleeping, so cancel is still
                ' checked on every pass. Once the fetch thread has ended and its last batch is
                ' taken, the loop ends.
                If Not GetRecordsFromQBThread.IsAlive AndAlso mPurchaseOrderParsedQueue.Count = 0 Then Exit Do
                If mPurchaseOrderParsedQueue.Count = 0 Then Continue Do
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    GetRecordsFromQBThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                recordsLeftToCheck -= gTask.AmountRecordsPerQuery
                ' The lock pairs with the fetch thread's enqueue, which runs on the other thread.
                SyncLock mPurchaseOrderParsedQueue
                    purchaseOrderList = mPurchaseOrderParsedQueue.Dequeue()
                End SyncLock
                Call SendResponseToDatabase(purchaseOrderList)
                ' A fresh list is assigned so the batch just sent is not reused by the next pass.
                purchaseOrderList = New List(Of PurchaseOrder)
            Loop

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Raw responses from the fetch thread; each is enqueued and then dequeued right after parsing,
    ''' and its count throttles fetching above ten.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    Dim mPurchaseOrderParsedQueue As New Queue(Of List(Of PurchaseOrder))
    ''' <summary>
    ''' The first call starts the iterator and sets the total as the count returned plus the count
    ''' remaining. For example, 500 returned with 700 remaining gives a total of 1200 and a fetched
    ''' count of 500. Two more pages of 500 and 200 then bring mRecordCount to 1200, which ends the
    ''' loop.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim purchaseOrderList As New List(Of PurchaseOrder)
        Try
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.PurchaseOrder, True, "")
            mResponseQueue.Enqueue(gResponse)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek comes before Dequeue so the trace saves the same response that is then parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkPurchaseOrderQueryRs(purchaseOrderList, mResponseQueue.Dequeue(), False, False)
            SyncLock mPurchaseOrderParsedQueue
                mPurchaseOrderParsedQueue.Enqueue(purchaseOrderList)
            End SyncLock
            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' On cancel the thread exits, leaving already queued batches for the consumer loop,
            ' which stops on its own cancel check.
            If gCancel = True Then
                Exit Sub
            End If
            Do While mRecordCount < gtotalRecord
                If gCancel = True Then
                    Exit Sub
                End If
                ' Waits while more than ten raw responses are pending, polling every 100
                ' milliseconds.
                Do While mResponseQueue.Count > 10
                    System.Threading.Thread.Sleep(100)
                Loop
                ' Continues the query from gIteratorID, which the previous call left set.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.PurchaseOrder, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                purchaseOrderList = New List(Of PurchaseOrder)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkPurchaseOrderQueryRs(purchaseOrderList, mResponseQueue.Dequeue(), False, False)
                SyncLock mPurchaseOrderParsedQueue
                    mPurchaseOrderParsedQueue.Enqueue(purchaseOrderList)
                End SyncLock
                ' The returned count accumulates toward gtotalRecord, which controls when the loop
                ' ends.
                mRecordCount += Integer.Parse(gRetCount)
                ' A page that comes back empty ends the fetch.
                If Integer.Parse(gRetCount) = 0 Then Exit Do
            Loop
        Catch ex As Exception
            ' An abort or a cancel ends the thread quietly; any other exception is logged and
            ' recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub
#End Region

End Class
