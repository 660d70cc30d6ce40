' Loads QuickBooks Charge records into the database table "charge" through one of four paths: one
' query for small sets, date-chunked queries, PopulateBlock for large sets, or a two-thread
' pipeline in which a worker pages through a QuickBooks iterator while the calling thread writes
' each parsed batch. The helper calls share module-level globals such as gResponse, gStatusCode,
' gStatusMessage, gRetCount, gtotalRecord and gCancel. Each helper sets them, and the code reads
' them right after the call, before the next request overwrites them. Progress and stops are
' reported through StatusEvent and CancelEvent, and gCancel is checked between steps.
Imports System.Threading
Imports Enumerations
Imports SDKCore10.Module_SDKCore

Partial Public Class Charges
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    'the tablename to use for quickbooks xml
    Public Const TableNameQB As String = "Charge"

    'the tablename to use for the database
    Public Const TableNameDB As String = "charge"

    Public Const EnumTableName As qbTableName = qbTableName.Charge
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    'used to return object of all charge records
    Public chargeList As New List(Of Charge)

    'used to return object of all charge records to update
    Public chargeListToUpd As New List(Of Charge)

    ''' <summary>
    ''' Holds raw XML responses on the worker thread. Each response is enqueued, then peeked for
    ''' tracing and dequeued for parsing straight away.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Running count of records fetched by the worker thread, compared against gtotalRecord to
    ''' decide when paging ends.
    ''' </summary>
    Dim mRecordCount As Integer = 0

    ''' <summary>
    ''' Parsed batches passed from the worker thread to the calling thread. Both Enqueue and Dequeue
    ''' lock on this queue object.
    ''' </summary>
    Dim mChargeParsedQueue As New Queue(Of List(Of Charge))

    ''' <summary>
    ''' Returns False on cancellation, a "-1" status, an empty response, a missing database
    ''' connection or an exception. Returns True on a successful write, and also when QuickBooks
    ''' reports no match or any other non-success status, which is logged only as a warning.
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating Charge Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Charge Table.")

            gRecordSent = 0

            chargeList = New List(Of Charge)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date chunking takes precedence, so the record-count query is skipped entirely when a
            ' chunk size is set.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            GetRecordCount(TableNameQB, qbTableName.Charge)

            ' A count of "0" skips the data query and goes straight to the status-message checks
            ' at the end of the method.
            If gRetCount = "0" Then
            Else
                ' If the count fails to parse or does not exceed the per-query amount, a single
                ' request fetches everything. For example, with 1000 per query, 5000 records go to
                ' a block path and 800 are fetched at once.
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

                SendRequestToQB(TableNameQB, qbTableName.Charge)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    'No records were returned
                    glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'Get the attributes from the response
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    'Error
                    glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Status "0" means success with data. Any other code besides "-1" falls through to
                ' the warning branch and still returns True.
                If gStatusCode = "0" Then
                    'Success and there are data records
                    TracePopulateSave(TableNameQB, "")
                    WalkChargeQueryRs(chargeList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'only use this when the  table does not have any records
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' In "del" mode the table is rebuilt when tables are created from scratch,
                        ' and otherwise only its rows are deleted. Other append modes keep the
                        ' existing rows.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    ' The total is reset to the number of records actually parsed, replacing the
                    ' value from the count query, before the list is sent.
                    gtotalRecord = chargeList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(chargeList)

                    Return True
                End If
            End If

            ' Matched as an exact string. A table with no records, or one the QuickBooks edition
            ' does not support, counts as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Charge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            'All other error.
            glog.LogEntry(gWarning, "Could not populate Charge Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Charge  table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Splits the task's date range into windows of NumberOfDayInChunk days. Each window is
    ''' queried, parsed and written before the next one starts, all over one database connection
    ''' opened up front.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            chargeList = New List(Of Charge)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'only use this when the  table does not have any records
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Charge Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim ToDate = ""
            Dim BlockSize = gTask.NumberOfDayInChunk
            Dim DateMacro As qbReportDateMacro = gTask.DateMacro

            Dim fromDate1, toDate1 As String
            fromDate1 = gTask.FromDate
            toDate1 = gTask.ToDate

            ' Custom and All use the task's FromDate and ToDate as given. Any other macro is
            ' handed, with both variables, to FromDataMacroToDateRange to obtain a concrete range.
            If DateMacro <> qbReportDateMacro.Custom And DateMacro <> qbReportDateMacro.All Then
                FromDataMacroToDateRange(DateMacro, fromDate1, toDate1)
            End If

            While True
                ' Each pass starts with an empty list and a cleared response, so a failed request
                ' cannot resend the previous chunk's data.
                chargeList = New List(Of Charge)
                gResponse = ""
                ' With a block of 7 days starting on day 1, this window ends on day 8. The next
                ' starts on day 9 and ends on day 16, since each end is start plus the block size.
                ToDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, BlockSize, Date.Parse(fromDate1)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.Charge, fromDate1, ToDate, toDate1)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Get the attributes from the response
                GetAttributes(TableNameQB)

                ' A "-1" status in any chunk stops the whole load with False. Chunks already
                ' written stay in the table.
                If gStatusCode = "-1" Then
                    'Error
                    glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Other non-zero status codes skip the write for this window but still move on to
                ' the next one.
                If gStatusCode = "0" Then
                    'Success and there are data records
                    TracePopulateSave(TableNameQB, "")
                    WalkChargeQueryRs(chargeList, "", False, False)
                    If chargeList.Count > 0 Then
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    End If
                    SendResponseToDatabase(chargeList)
                End If

                ' Stops once a chunk end reaches or passes the requested end date. The last chunk's
                ' query stops at that date.
                If Date.Parse(ToDate) >= Date.Parse(toDate1) Then
                    Return True
                End If

                ' The next window starts the day after the previous end, so no day is queried
                ' twice.
                fromDate1 = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(ToDate)).ToString)
            End While
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkCharge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Producer/consumer load: GetRecordsFromQb runs on a second thread and fills
    ''' mChargeParsedQueue, while this loop busy-polls the queue and writes each batch in arrival
    ''' order.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' Starts from the record count found in Populate and drops by one page size per written
        ' batch.
        Dim remainingRecords = gtotalRecord
        Try

            mResponseQueue = New Queue(Of String)
            mChargeParsedQueue = New Queue(Of List(Of Charge))
            mRecordCount = 0
            chargeList = New List(Of Charge)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The worker starts fetching while the database connection is still being opened on
            ' this thread.
            Dim myThread As New System.Threading.Thread(AddressOf GetRecordsFromQb)
            myThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            While True
                If gCancel = True Then
                    ' Aborting the worker raises an exception inside it, which its handler
                    ' recognises by message and exits quietly.
                    myThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Once the worker thread has ended and its last batch is taken, the loop ends.
                If Not myThread.IsAlive AndAlso mChargeParsedQueue.Count = 0 Then Exit While
                ' Spins until the worker thread has queued a parsed batch.
                If mChargeParsedQueue.Count = 0 Then
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    myThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' For example, 2500 records at 1000 per query leave 1500, then 500, then -500
                ' after three batches.
                remainingRecords -= gTask.AmountRecordsPerQuery

                ' Locks the same object the worker locks when enqueuing, so a dequeue never
                ' overlaps an enqueue.
                SyncLock mChargeParsedQueue
                    chargeList = mChargeParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(chargeList)
                chargeList = New List(Of Charge)

                ' The worker must also have ended with nothing left queued, so a low count alone
                ' never drops pending batches.
                If remainingRecords <= 0 AndAlso Not myThread.IsAlive AndAlso mChargeParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Charge  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. The first call starts the QuickBooks iterator with an empty ID,
    ''' and each later call continues it with gIteratorID, parsing every page into a new list for
    ''' the consumer.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tempChargeList As New List(Of Charge)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Charge, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The expected total is this page's count plus the iterator's remaining count. For
            ' example, 1000 returned and 1500 remaining give 2500, and the loop below runs until
            ' mRecordCount reaches it, or a page comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkChargeQueryRs(tempChargeList, mResponseQueue.Dequeue, False, False)
            SyncLock mChargeParsedQueue
                mChargeParsedQueue.Enqueue(tempChargeList)
            End SyncLock
            ' A new list is created after each enqueue so the consumer owns the queued list alone.
            tempChargeList = New List(Of Charge)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                Exit Sub
            End If
            While mRecordCount < gtotalRecord
                If gCancel = True Then
                    Exit Sub
                End If

                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While

                ' Blocks until QuickBooks returns the next page. The page's count arrives in
                ' gRetCount.
                GetRecordAndDataStart(TableNameQB, qbTableName.Charge, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tempChargeList = New List(Of Charge)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkChargeQueryRs(tempChargeList, mResponseQueue.Dequeue, False, False)
                SyncLock mChargeParsedQueue
                    mChargeParsedQueue.Enqueue(tempChargeList)
                End SyncLock
                ' A page with zero records ends paging, so a total that is never reached cannot
                ' loop forever.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While

            End While
        Catch ex As Exception
            ' Aborts from the calling thread and cancellations end quietly. Any other error is
            ' logged and recorded, and batches already queued stay for the consumer to write.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Charge  Table. " & ex.Message, gMyName, False)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            End If

        End Try
    End Sub

End Class
