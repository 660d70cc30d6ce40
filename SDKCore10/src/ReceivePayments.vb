' Loads receive-payment records from QuickBooks into a database table by one of three routes: a
' single query, a series of date-range windows, or block loads that may use a second thread.
' Populate picks the route: the task's chunk setting comes first, then the record count reported
' by QuickBooks. Every route prepares the target table, opens the database connection and passes
' parsed lists to SendResponseToDatabase. Most state travels through shared globals such as
' gResponse, gStatusCode, gStatusMessage, gRetCount, gtotalRecord and gCancel, so each call that
' fills one must run before the code that reads it. In the threaded route, GetRecordsFromQb runs
' on a worker thread and fills mReceivePaymentParsedQueue, which PopulateBlockMultiThreat drains
' on the calling thread.
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports Enumerations
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading

Partial Public Class ReceivePayments
    ''' <summary>
    ''' Holds the batch currently being parsed or sent; every route replaces it with a fresh list
    ''' before filling it.
    ''' </summary>
    Public receivePaymentList As New List(Of ReceivePayment)
    Public receivePaymentListToUpd As New List(Of ReceivePayment)
    Public Const EnumTableName = qbTableName.ReceivePayment

    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True


    ''' <summary>
    ''' Running count of records fetched by the worker thread; the fetch loop stops once it reaches
    ''' gtotalRecord.
    ''' </summary>
    Private mRecordCount As Integer = 0
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Carries each raw response string from the fetch call to the parser inside GetRecordsFromQb.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed batches handed from the worker thread to PopulateBlockMultiThreat; Enqueue and
    ''' Dequeue take a SyncLock on this same object.
    ''' </summary>
    Private mReceivePaymentParsedQueue As New Queue(Of List(Of ReceivePayment))


    ''' <summary>
    ''' Returns False on cancel, status "-1", an empty response, a failed connection or an
    ''' exception, and True otherwise, including when QuickBooks finds nothing.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ReceivePayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ReceivePayment Table.")
            gRecordSent = 0
            receivePaymentList = New List(Of ReceivePayment)()
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Query the record count
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A positive chunk size takes precedence, so the record count is never queried on that
            ' route.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If
            ' Leaves the count as a string in gRetCount, which the following lines compare and
            ' parse.
            GetRecordCount(TableNameQB, qbTableName.ReceivePayment)
            ' A count of "0" skips every query and falls through to the status-message checks at
            ' the end of the Try block.
            If gRetCount = "0" Then

            Else
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' For example, a count of 2500 with 1000 records per query takes a block
                    ' route, while 800 falls through to the single query below; an unparsable
                    ' count also falls through.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return CBool(PopulateBlockMultiThreat())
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
                ' The reply is read back from gResponse, and the failure text from gStatusMessage.
                SendRequestToQB(TableNameQB, qbTableName.ReceivePayment)


                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "ReceivePayment: " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    ' gStatusCode is tested right after this call, so the call must come first.
                    GetAttributes(TableNameQB)
                    ' "-1" is a hard failure and "0" is success; any other code skips both
                    ' branches and ends in the final warning, which returns True.
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "ReceivePayment: " & gStatusMessage, gMyName, False)
                        Return False
                    ElseIf gStatusCode = "0" Then

                        TracePopulateSave(TableNameQB, "")
                        WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
                        ' Collects each applied-to TxnID from every payment into the shared global
                        ' list, and the Contains check keeps each ID to a single entry.
                        For Each rp In receivePaymentList
                            For Each attr In rp.appliedToTxnRetList
                                If Not gPurchaseOrderTxnIDsAppliedFromReceivePayment.Contains(attr.TxnID) Then
                                    gPurchaseOrderTxnIDsAppliedFromReceivePayment.Add(attr.TxnID)
                                End If
                            Next
                        Next
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If

                        ' Table preparation runs only in "del" mode on a table without records: it
                        ' either recreates the table or deletes its rows, depending on
                        ' gCreateTablesFromScratch.
                        If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' We now have a list full of ReceivePayment objects.  Send the List to the Database with SendResponseToDatabase() function
                        gtotalRecord = receivePaymentList.Count
                        ' Resets the progress counters so they match this single batch.
                        gRecordSent = 0
                        SendResponseToDatabase(receivePaymentList)
                        Return True
                    End If
                End If
            End If
            ' The comparison uses the exact message text; this "no match" reply counts as success
            ' and produces only a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ReceivePayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate ReceivePayment Table. " & gStatusMessage, gMyName, False)
            ' Any other unhandled status also returns True after a warning, so the caller goes on.
            Return True
        Catch ex As System.Exception
            glog.LogEntry(gError, "Error Populating ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Walks the task's date range in windows of NumberOfDayInChunk days, sending one query per
    ''' window and saving each window's results before moving to the next.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            Dim fromDateToString, toDateToString As String
            gRecordSent = 0
            mRecordCount = 0
            Dim totalDayOfChunk As Long
            receivePaymentList = New List(Of ReceivePayment)()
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
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating ReceivePayment Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            fromDateToString = ""
            totalDayOfChunk = gTask.NumberOfDayInChunk
            Dim fromDateMacro As qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim toDate As String = gTask.ToDate
            ' Named date macros other than All and Custom are turned into concrete from and to
            ' dates; All and Custom use the task's dates unchanged.
            If fromDateMacro <> qbReportDateMacro.All And fromDateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(fromDateMacro, fromDate, toDate)
            End If
            Do
                receivePaymentList = New List(Of ReceivePayment)()
                gResponse = ""
                fromDateToString = gXmlBuilder.QBFormatDate(DateAdd((DateInterval.Day), (totalDayOfChunk), Date.Parse(fromDate)).ToString())
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.ReceivePayment, fromDate, fromDateToString, toDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' "-1" stops the whole load, while any other nonzero code skips saving this window
                ' and the loop goes on to the next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ReceivePayment: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
                    If receivePaymentList.Count > 0 Then
                        ' Sets the progress total from the rows added and updated so far.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(receivePaymentList)
                End If
                ' The loop can only leave through a return: it succeeds once a window end reaches
                ' or passes toDate.
                If Date.Parse(fromDateToString) >= Date.Parse(toDate) Then
                    Return True
                Else
                    fromDate = gXmlBuilder.QBFormatDate(DateAdd((DateInterval.Day), (1), Date.Parse(fromDateToString)).ToString())
                End If

            Loop
        Catch ex As System.Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object, and Populate converts the result with
    ''' CBool.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim fromDateToString As String = ""
        ' Counts down by one page size for each batch taken: 2500 with 1000 per query gives 1500,
        ' then 500, then -500.
        Dim recordRemaining As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)()
            mReceivePaymentParsedQueue = New Queue(Of List(Of ReceivePayment))
            mRecordCount = 0
            receivePaymentList = New List(Of ReceivePayment)()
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

            ' The worker starts fetching before the connection is opened, so QuickBooks queries
            ' overlap the database setup.
            Dim getRecordsFromQbWorker As New Thread(AddressOf GetRecordsFromQb)
            getRecordsFromQbWorker.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            'is queried?
            While True
                If gCancel Then
                    ' Abort raises a thread-abort exception in the worker, and the worker's catch
                    ' block recognises it by its message and logs nothing.
                    getRecordsFromQbWorker.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' This loop checks the queue over and over without sleeping until the worker
                ' has ended and its last batch has been taken.
                If Not getRecordsFromQbWorker.IsAlive AndAlso mReceivePaymentParsedQueue.Count = 0 Then Exit While
                If Not mReceivePaymentParsedQueue.Count = 0 Then
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        getRecordsFromQbWorker.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    Else
                        ' The decrement uses the page size, not the real batch size, so a short
                        ' final batch still counts as a full page.
                        recordRemaining = recordRemaining - gTask.AmountRecordsPerQuery
                        'Dequeue from queue
                        SyncLock mReceivePaymentParsedQueue
                            ' The Dequeue runs under the same lock the worker holds while it
                            ' enqueues.
                            receivePaymentList = mReceivePaymentParsedQueue.Dequeue()
                        End SyncLock
                        SendResponseToDatabase(receivePaymentList)
                        ' We now have a list full of ReceivePayment objects.  Send the List to the Database with SendResponseToDatabase() function
                        receivePaymentList = New List(Of ReceivePayment)()
                        ' instantiate a new list for appending those coming...
                        If recordRemaining <= 0 AndAlso Not getRecordsFromQbWorker.IsAlive AndAlso mReceivePaymentParsedQueue.Count = 0 Then
                            Exit While
                        End If
                    End If
                End If
            End While
            ' The loop leaves only once the worker has ended and the queue is empty, so every
            ' enqueued batch has been sent by this point.
            Return True
        Catch ex As System.Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first call starts a QuickBooks iterator and each later call continues it through
    ''' gIteratorID, parsing every page and passing it on through the shared queue.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tempReceivePaymentList As New List(Of ReceivePayment)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.ReceivePayment, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first page plus the iterator's remaining count: 1000 returned with
            ' 1500 remaining gives 2500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            ' The raw response is saved for tracing before it is parsed and dequeued.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkReceivePaymentQueryRs(tempReceivePaymentList, mResponseQueue.Dequeue(), False, False)
            SyncLock mReceivePaymentParsedQueue
                mReceivePaymentParsedQueue.Enqueue(tempReceivePaymentList)
            End SyncLock
            ' A new list is needed because the queued list object is now owned by the consumer
            ' thread.
            tempReceivePaymentList = New List(Of ReceivePayment)()
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If
            ' Ends once the fetched count reaches the total, on cancel, or on an empty page.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                Else
                    ' Waits while more than ten raw responses are pending.
                    While mResponseQueue.Count > 10
                        Thread.Sleep(100)
                    End While
                    ' Passing False and the saved iterator ID continues the iteration instead of
                    ' starting a new one.
                    GetRecordAndDataStart(TableNameQB, qbTableName.ReceivePayment, False, gIteratorID)
                    mResponseQueue.Enqueue(gResponse)
                    tempReceivePaymentList = New List(Of ReceivePayment)()
                    TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                    WalkReceivePaymentQueryRs(tempReceivePaymentList, mResponseQueue.Dequeue(), False, False)
                    SyncLock mReceivePaymentParsedQueue
                        mReceivePaymentParsedQueue.Enqueue(tempReceivePaymentList)
                    End SyncLock
                    ' This relies on gRetCount holding this batch's count. A batch that
                    ' returns 0 ends the loop.
                    mRecordCount += Integer.Parse(gRetCount)
                    If Integer.Parse(gRetCount) = 0 Then Exit While
                End If
            End While
        Catch ex As System.Exception
            ' Exceptions caused by Abort or by a cancel are ignored without logging; every other
            ' exception is logged and recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ReceivePayment  Table. " & ex.Message, gMyName, False)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            End If
        End Try
    End Sub

End Class
