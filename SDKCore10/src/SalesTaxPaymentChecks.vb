' Loads SalesTaxPaymentCheck records from QuickBooks into a database table in one of three ways,
' chosen from the task settings and the record count: one query, date-range chunks, or a
' producer/consumer pair on two threads. Populate asks QuickBooks for the count and dispatches.
' Each path resets the list, prepares the target table, opens the database connection, parses each
' response with WalkSalesTaxPaymentCheckQueryRs and passes the parsed list to
' SendResponseToDatabase. All paths share globals such as gResponse, gRetCount, gStatusCode,
' gtotalRecord and gCancel, so each query call must come before the parse and the status checks
' that read them.
Imports SDKDB10

Partial Public Class SalesTaxPaymentChecks

    ''' <summary>
    ''' Holds the records parsed from the current response. Every populate path and every batch
    ''' replaces it with a new list before filling it.
    ''' </summary>
    Public salesTaxPaymentCheckList As New List(Of SalesTaxPaymentCheck)()
    Public salesTaxPaymentCheckListToUpd As New List(Of SalesTaxPaymentCheck)()

    'Populate
    Public Const TableNameQB As String = "SalesTaxPaymentCheck"
    ''' <summary>
    ''' Lowercase table name, used for the database-side create, delete and send calls. TableNameQB
    ''' is what gets sent to QuickBooks.
    ''' </summary>
    Public Const TableNameDB As String = "salestaxpaymentcheck"
    ''' <summary>
    ''' Passed together with TableNameQB to every QuickBooks query helper below.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.SalesTaxPaymentChecks


    'Permissions for CRUD
    ' If true then that option is made available.
    '
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    'Used for Mutt threading
    Private mRecordCount As Integer = 0
    'Mutlithread-Consumer Producer Pattern
    '
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Raw response strings in the producer thread. Each response is enqueued, peeked for tracing
    ''' and dequeued for parsing. It is recreated at the start of each threaded populate.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed batches handed from GetRecordsFromQb to PopulateBlockMultiThreat. Both the Enqueue
    ''' and the Dequeue happen inside SyncLock on this queue.
    ''' </summary>
    Private mSalesTaxPaymentCheckParsedQueue As New Queue(Of List(Of SalesTaxPaymentCheck))

#Region "Populate methods"
    ''' <summary>
    ''' Returns False on cancel, a failed send, status -1, a missing database connection or an
    ''' exception. Returns True after a successful send, on an empty result, and after only a
    ''' warning when the status is neither 0 nor -1.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating SalesTaxPaymentCheck Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesTaxPaymentCheck Table.")
            gRecordSent = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)


            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Chunk mode takes precedence and skips the record-count query entirely.
            If gTask.NumberOfDayInChunk > 0 Then 'Day In Chunk
                Return PopulateBlockDateInChunk()
            Else
                GetRecordCount(TableNameQB, EnumTableName)
            End If

            ' A count of "0" matches neither branch, so control falls through to the
            ' status-message check below.
            If gRetCount = "0" Then
            Else
                ' If the count does not parse, or fits in one query, a single full query follows.
                ' For example, with AmountRecordsPerQuery 1000, a count of 2500 goes to a block
                ' path and 800 stays here.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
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
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")


                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response means the request to QuickBooks failed, so nothing is parsed.
                If gResponse = "" Then
                    'An Error occured while sending Query to QB.
                    glog.LogEntry(gError, "SalesTaxPaymentCheck: " + gStatusMessage, gMyName, False)
                    Return False
                End If

                ' The status code and message checked next are read after GetAttributes runs on
                ' the response.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesTaxPaymentCheck: " + gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Only in "del" mode with gTableHasRecords False is the table rebuilt (when
                    ' gCreateTablesFromScratch is True) or emptied (otherwise). In any other case
                    ' new rows are added to the existing contents.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The progress total is reset to the number actually parsed, so the send
                    ' progress counts against this list rather than the queried count.
                    gtotalRecord = salesTaxPaymentCheckList.Count()
                    gRecordSent = 0
                    SendResponseToDatabase(salesTaxPaymentCheckList)
                    Return True
                End If
            End If

            ' This exact QuickBooks message is treated as an empty table and counts as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesTaxPaymentCheck is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate SalesTaxPaymentCheck Table. " + gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            ' Any exception is both logged and recorded through NewError, and the populate reports
            ' failure.
            glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Query data by using from and to value specify
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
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
                glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating SalesTaxPaymentCheck Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If


            ' End date of the chunk being queried. It is recomputed on every pass of the loop
            ' below.
            Dim chunkToDate As String = ""

            Dim numberOfDay As Long = gTask.NumberOfDayInChunk
            Dim toDateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim toDate As String = gTask.ToDate

            ' A date macro other than Custom replaces the task's FromDate and ToDate.
            If toDateMacro <> Enumerations.qbReportDateMacro.Custom And toDateMacro <> Enumerations.qbReportDateMacro.Custom Then FromDataMacroToDateRange(toDateMacro, fromDate, toDate)

            Do While (True)
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                gResponse = ""
                ' The chunk ends numberOfDay days after fromDate. With NumberOfDayInChunk 7 and
                ' fromDate on day 1, chunkToDate is day 8 and the next chunk starts on day 9.
                chunkToDate = gXmlBuilder.QBFormatDate(CDate(DateAdd(DateInterval.Day, numberOfDay, CDate(fromDate))).ToString())

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, fromDate, chunkToDate, toDate)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' Status -1 stops the whole chunked populate. Any other non-zero status skips
                ' sending this chunk, but the loop still moves on to the next date range.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesTaxPaymentCheck: " + gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, "", False, False)
                    ' When the chunk returned rows, the progress total becomes the running
                    ' added-plus-updated counts.
                    If salesTaxPaymentCheckList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(salesTaxPaymentCheckList)
                End If
                ' chunkToDate can pass toDate, but the last chunk's query stops at toDate.
                ' The loop stops once a chunk ends on or after toDate.
                If CDate(chunkToDate) < CDate(toDate) Then
                    ' The next chunk starts the day after chunkToDate, so consecutive chunks do
                    ' not overlap.
                    fromDate = gXmlBuilder.QBFormatDate(CDate(DateAdd(DateInterval.Day, 1, CDate(chunkToDate))).ToString())
                Else
                    Exit Do
                End If
            Loop


            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkSalesTaxPaymentCheck  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Consumer side of the threaded populate. It returns a Boolean value: False on cancel, a
    ''' missing connection or an exception, True once every batch has been sent.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim OtherError As String = ""
        ' Starts at the count Populate parsed and drops by AmountRecordsPerQuery per batch. With
        ' 2500 and 1000 it goes 1500, 500, then -500.
        Dim numOfIterations As Integer = gtotalRecord
        Try
            ' New queues stop batches left from an earlier run from being sent.
            mResponseQueue = New Queue(Of String)
            mSalesTaxPaymentCheckParsedQueue = New Queue(Of List(Of SalesTaxPaymentCheck))
            mRecordCount = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)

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

            ' The producer starts before the connection check, so fetching from QuickBooks
            ' overlaps with opening the database.
            Dim thrProducer As New Threading.Thread(AddressOf GetRecordsFromQb)
            thrProducer.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            Do
                ' This spins until the producer has queued a parsed batch. gCancel is checked on
                ' every pass so a cancel also aborts the producer. Once the producer has ended and
                ' its last batch is taken, the populate is done.
                Do 'Wait until we have at least 1 Record in Parsed Queue
                    If gCancel Then
                        ' Aborting the producer raises the "Thread was being aborted" exception,
                        ' which GetRecordsFromQb catches and ignores.
                        thrProducer.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If Not thrProducer.IsAlive AndAlso mSalesTaxPaymentCheckParsedQueue.Count = 0 Then Return True
                Loop While (mSalesTaxPaymentCheckParsedQueue.Count = 0)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    thrProducer.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The consumer stops once the producer has ended and nothing is left queued (see
                ' above); the count alone does not stop it while more batches can come.
                numOfIterations -= (gTask.AmountRecordsPerQuery)
                SyncLock mSalesTaxPaymentCheckParsedQueue
                    ' Taken under the same lock the producer uses to enqueue, so a batch is never
                    ' read while it is being added.
                    salesTaxPaymentCheckList = mSalesTaxPaymentCheckParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(salesTaxPaymentCheckList)
                ' A new list, so the list just sent is not reused for the next batch.
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
            Loop While (numOfIterations > 0) OrElse thrProducer.IsAlive OrElse mSalesTaxPaymentCheckParsedQueue.Count > 0

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat SalesTaxPaymentCheck  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Producer thread. The first call with True and no iterator ID opens the QuickBooks iterator.
    ''' Later calls pass gIteratorID to fetch the next page, and each parsed page is queued for the
    ''' consumer.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        Dim salesTaxPaymentCheckParsedList As New List(Of SalesTaxPaymentCheck)

        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)

            ' Expected total is the first page plus what the iterator reports as remaining. For
            ' example, 1000 returned with 1500 remaining gives 2500.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            mRecordCount = Int32.Parse(gRetCount)

            ' Peek before Dequeue, so the trace saves exactly the response that is then parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckParsedList, mResponseQueue.Dequeue, False, False)
            SyncLock mSalesTaxPaymentCheckParsedQueue
                mSalesTaxPaymentCheckParsedQueue.Enqueue(salesTaxPaymentCheckParsedList)
            End SyncLock

            salesTaxPaymentCheckParsedList = New List(Of SalesTaxPaymentCheck)

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel seen after the first page stops the producer before it opens further pages.
            If gCancel Then Return

            While (mRecordCount < gtotalRecord) 'more iterators remain
                If gCancel Then Return
                ' Waits in 100 ms steps while more than 10 raw responses are queued.
                While mResponseQueue.Count > 10 'if there are already 10 responses queued, we should wait to let Consumer consume...
                    'sleep 0.1 second then check again
                    System.Threading.Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                salesTaxPaymentCheckParsedList = New List(Of SalesTaxPaymentCheck)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckParsedList, mResponseQueue.Dequeue, False, False)
                SyncLock mSalesTaxPaymentCheckParsedQueue
                    mSalesTaxPaymentCheckParsedQueue.Enqueue(salesTaxPaymentCheckParsedList)
                End SyncLock
                ' This adds the count from the response just fetched, which moves the loop toward
                ' gtotalRecord. An empty response ends the loop.
                mRecordCount += Int32.Parse(gRetCount)
                ' A page with no records ends the loop even if mRecordCount is still below
                ' gtotalRecord, so it cannot spin forever.
                If Int32.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' Aborts from the consumer and cancels end the thread quietly. Any other error is
            ' logged and recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesTaxPaymentCheck  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try

    End Sub


#End Region


End Class
