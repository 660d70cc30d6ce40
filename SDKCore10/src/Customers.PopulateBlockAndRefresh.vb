' Loads QuickBooks customer records into the customer table and the "shiptoaddressret" table, or
' refreshes them. It offers several routes: single-threaded iterator paging, date-window paging,
' and two producer/consumer variants where a background reader thread queries and parses while the
' calling thread writes batches. The threads share mCustomerParsedQueue (locked on enqueue and
' dequeue), mResponseQueue, mRecordCount and global reply state such as gResponse and gRetCount.
' gCancel is polled between steps. In "del" mode, tables are rebuilt or emptied only when the
' target table has no records, and the database connection is opened before any batch is written.
Imports Xmlns = SDKCore10.xmlns
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Imports SDKDB10.Module_DB
Imports Enumerations
Imports Enumerations.Module_Enums
Imports LSSchedulerServerController
Imports GlobalVariable

Partial Public Class Customers


#Region "Populate Methods"

    ''' <summary>
    ''' Producer/consumer load by ListID. GetRecordsFromQbByListID fetches and parses customers on a
    ''' background thread while this loop writes each parsed batch. The Object return carries
    ''' Boolean values: True once the reader has ended and its batches are written; False on cancel,
    ''' a missing connection or an exception.
    ''' </summary>
    Private Function PopulateByListIDMultiThreat() As Object

        Dim mResponse As String = ""
        ' Created before the Try and before the reader starts, because the reader thread enqueues
        ' into this same instance.
        mCustomerParsedQueue = New Queue(Of List(Of Customer))

        Try
            mResponseQueue = New Queue(Of String)
            mRecordCount = 0
            customerList = New List(Of Customer)

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If


            ' Both tables are handled together. With the scratch flag they are recreated;
            ' otherwise their rows are deleted. If the target table already has records, or the
            ' mode is not "del", the rows are kept.
            If gAppendData = "del" And gCreateTablesFromScratch And
                Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And
                Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("shiptoaddressret", True)

            End If
            ' The reader starts before the connection is opened, so querying overlaps with
            ' connecting. If the connection fails, the reader is aborted before returning.
            Dim GetRecordsThread = New Thread(AddressOf GetRecordsFromQbByListID)


            GetRecordsThread.Start()

            If Not OpenDatabaseConnection() Then

                glog.LogEntry(gError, "Error PopulateByListIDMultiThreat Customer Table. NO database connection.", gMyName, False)
                GetRecordsThread.Abort()
                RaiseEvent CancelEvent()

                Return False

            End If


            ' Polls the parsed queue without waiting. Cancellation is checked on every pass. The
            ' loop ends on cancel, once the reader thread has finished and the queue is empty, or
            ' on an exception.
            Do

                ' Sampled before the queue count is read. If the reader was already dead here, all
                ' of its batches were enqueued earlier, so an empty queue below really means the
                ' work is finished.
                Dim readerDone As Boolean = Not GetRecordsThread.IsAlive
                If (gCancel) Then

                    GetRecordsThread.Abort()
                    RaiseEvent CancelEvent()

                    Return False

                End If

                If mCustomerParsedQueue.Count = 0 Then

                    If readerDone Then Exit Do

                    Continue Do

                End If

                RaiseEvent StatusEvent("Sending records to database")
                If (gCancel) Then
                    GetRecordsThread.Abort()

                    RaiseEvent CancelEvent()

                    Return False

                End If

                SyncLock mCustomerParsedQueue
                    ' This loop is the only consumer, so the non-zero count seen above still holds
                    ' when dequeuing under the reader's lock.
                    customerList = mCustomerParsedQueue.Dequeue()
                End SyncLock

                SendResponseToDatabase(customerList)
                ' A fresh list keeps the shared field from pointing at the batch just written.
                customerList = New List(Of Customer)


            Loop

            Return True

        Catch ex As Exception

            glog.LogEntry(gError, "Populate Block PopulateByListIDMultiThreat Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateByListIDMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reader thread for PopulateByListIDMultiThreat. It takes the customers already parsed from
    ''' gResponse as a list of ListIDs and sends one request per ListID. Each reply is parsed into
    ''' its own list and enqueued as one batch. It ends quietly on cancel or abort.
    ''' </summary>
    Private Sub GetRecordsFromQbByListID()


        Dim customerListTempAll As New List(Of Customer)
        Dim customerListTemp As New List(Of Customer)
        Dim iEnumCustomer As List(Of Customer).Enumerator


        Try

            ' The parsed list supplies the ListIDs to fetch, and its count becomes the progress
            ' total. For example, 250 customers means 250 separate requests.
            WalkCustomerQueryRs(customerListTempAll, gResponse, False, False, True)
            gtotalRecord = customerListTempAll.Count
            iEnumCustomer = customerListTempAll.GetEnumerator()

            Do While iEnumCustomer.MoveNext


                If gCancel Then

                    Exit Sub

                End If

                ' Throttle: waits in 100 ms steps while more than 10 raw replies are queued.
                Do While mResponseQueue.Count > 10

                    Thread.Sleep(100)

                Loop

                SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, iEnumCustomer.Current.ListID)


                ' gResponse holds the reply just received. It is enqueued, traced through Peek,
                ' then dequeued for parsing in the same pass.
                mResponseQueue.Enqueue(gResponse)
                customerListTemp = New List(Of Customer)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek.ToString)
                WalkCustomerQueryRs(customerListTemp, mResponseQueue.Dequeue, False, False, False)
                SyncLock mCustomerParsedQueue
                    mCustomerParsedQueue.Enqueue(customerListTemp)
                End SyncLock
                ' Counts completed ListID requests, one per customer.
                mRecordCount += 1

            Loop

        Catch ex As Exception

            ' Thread.Abort from the consumer arrives here as an exception and is recognised by its
            ' message text. Both it and cancellation end the thread without logging an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then

                Exit Sub

            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQbByListID Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQbByListID", ex.Message, "")

        End Try

    End Sub


    ''' <summary>
    ''' Splits the query range into windows of gTask.NumberOfDayInChunk days and sends one
    ''' QuickBooks request per window. Each window's records are written before the next request.
    ''' Returns True after the window that reaches ToDate; returns False on cancel, no connection, a
    ''' QuickBooks internal error, status -1 or an exception.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0
            customerList = New List(Of Customer)


            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If


            If gAppendData = "del" And gCreateTablesFromScratch And
       Not gTableHasRecords Then

                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)


            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And
       Not gTableHasRecords Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("shiptoaddressret", True)

            End If

            If Not OpenDatabaseConnection() Then

                glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Customer Table. NO database connection.", "")

                RaiseEvent CancelEvent()

                Return False

            End If

            Dim lMaxDateToDataBase As String = ""
            Dim lNumberOfDayInChunk As Long = gTask.NumberOfDayInChunk
            Dim lDateMacroToQuery As qbReportDateMacro = gTask.DateMacro
            Dim lFromDate As String = gTask.FromDate
            Dim lToDate As String = gTask.ToDate

            ' Custom and All skip the macro conversion and keep the task's own FromDate and ToDate
            ' read above.
            If lDateMacroToQuery <> qbReportDateMacro.Custom And lDateMacroToQuery <> qbReportDateMacro.All Then

                FromDataMacroToDateRange(lDateMacroToQuery, lFromDate, lToDate)

            End If
            Do

                customerList = New List(Of Customer)
                gResponse = ""

                ' The window end is the start date plus the chunk size in days, converted to
                ' QuickBooks date format. For example, 1 Jan with 30 days ends on 31 Jan.
                lMaxDateToDataBase = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, lNumberOfDayInChunk, Date.Parse(lFromDate)).ToString())

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

                ' Both the window end and the overall ToDate are passed, so the request can be
                ' bounded by either one.
                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.Customer, lFromDate, lMaxDateToDataBase, lToDate)
                If gInternalQuickBooksError Then

                    Return False

                End If

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

                GetAttributes(TableNameQB)

                ' Status "-1" stops the whole run, and "0" parses and writes the window. Any other
                ' status writes nothing for this window and moves on to the next.
                If gStatusCode = "-1" Then

                    glog.LogEntry(gError, "Customer: " + gStatusMessage, gMyName, False)

                    Return False

                ElseIf gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB, "")
                    WalkCustomerQueryRs(customerList, "", False, False, False)

                    If customerList.Count > 0 Then

                        ' The total comes from the rows-added and rows-updated counters as they
                        ' stand before this window is written, not from the list count.
                        gtotalRecord = gRowsAdded + gRowsUpdated

                    End If

                    SendResponseToDatabase(customerList)

                End If

                ' Stops once the window end reaches ToDate. The last window's query stops at it.
                ' Example: 1 Jan to 20 Jan with 30 days gives one window, 1 Jan to 31 Jan.
                If Date.Compare(Date.Parse(lMaxDateToDataBase), Date.Parse(lToDate)) >= 0 Then

                    Return True

                Else

                    ' The next window starts the day after the previous end, so windows never
                    ' overlap. For example, 1 Jan to 15 Feb with 30 days gives 1 Jan–31 Jan, then
                    ' 1 Feb–3 Mar in a non-leap year; the second window passes ToDate and returns
                    ' True.
                    lFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(lMaxDateToDataBase)).ToString())

                End If
            Loop
        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating Block Date In Chunk: Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single-threaded iterator paging. The first call starts an iteration whose reply reports how
    ''' many records were returned and how many remain. Later calls continue with gIteratorID until
    ''' mRecordCount reaches the total. Each page is parsed and written before the next request.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0

            customerList = New List(Of Customer)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            ' True with an empty iterator ID starts a new iteration. Later calls pass False and
            ' gIteratorID to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.Customer, True, "")


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            If gInternalQuickBooksError Then

                Return False

            End If

            WalkCustomerQueryRs(customerList, gResponse, False, False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            ' Tables are prepared only after the first page has been queried and parsed in memory.
            ' A cancel or QuickBooks error before this point leaves the existing tables untouched.
            If gAppendData = "del" And gCreateTablesFromScratch And
               Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And
       Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("shiptoaddressret", True)

            End If

            If Not OpenDatabaseConnection() Then

                glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName, False)

                RaiseEvent CancelEvent()

                Return False

            End If

            SendResponseToDatabase(customerList)

            ' Example: a first page of 500 with 1200 remaining gives a total of 1700. mRecordCount
            ' starts at 500, then rises to 1000, 1500 and 1700, so the loop makes three more
            ' requests.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)


            ' Records the running count after each written page.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord

                customerList = New List(Of Customer)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Customer, False, gIteratorID)

                If gInternalQuickBooksError Then

                    Return False

                End If

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If
                ' Counted before parsing, so an exception while walking still leaves this page
                ' counted. An empty page (records deleted meanwhile) ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then

                    Exit Do

                End If
                WalkCustomerQueryRs(customerList, gResponse, False, False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

                SendResponseToDatabase(customerList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            Return True


        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating Block Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulatingBlock", ex.Message, "")

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same paging as PopulateBlock, but GetRecordsFromQb queries and parses on a background thread
    ''' while this loop writes. Unlike the ListID variant, it also stops when the reader sets
    ''' gInternalQuickBooksError.
    ''' </summary>
    Private Function PopulateBlockMultiThreat() As Object

        Dim mResponse As String = ""
        ' Copied at entry, before the reader sets this run's total, so it starts from whatever
        ' total was stored earlier. It is counted down by gTask.AmountRecordsPerQuery per batch;
        ' for example, 1700 with 500 per query is -300 after the fourth batch.
        Dim lRemaining As Integer = gtotalRecord

        Try


            mResponseQueue = New Queue(Of String)
            mCustomerParsedQueue = New Queue(Of List(Of Customer))
            mRecordCount = 0
            customerList = New List(Of Customer)


            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If


            If gAppendData = "del" And gCreateTablesFromScratch And
                Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And
        Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("shiptoaddressret", True)

            End If
            Dim GetRecordsThread = New Thread(AddressOf GetRecordsFromQb)


            GetRecordsThread.Start()

            If Not OpenDatabaseConnection() Then

                glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName, False)
                GetRecordsThread.Abort()
                RaiseEvent CancelEvent()

                Return False

            End If

            Do

                ' The reader sets gInternalQuickBooksError when its query fails. Checking it here
                ' stops writing as well.
                If (gCancel Or gInternalQuickBooksError) Then

                    GetRecordsThread.Abort()
                    RaiseEvent CancelEvent()

                    Return False

                End If

                If mCustomerParsedQueue.Count = 0 Then

                    ' Once the reader has ended and its last batch is taken, the loop ends.
                    If Not GetRecordsThread.IsAlive AndAlso mCustomerParsedQueue.Count = 0 Then
                        Exit Do
                    End If

                    Continue Do

                End If

                RaiseEvent StatusEvent("Sending records to database")
                If (gCancel Or gInternalQuickBooksError) Then
                    GetRecordsThread.Abort()

                    RaiseEvent CancelEvent()

                    Return False

                End If

                ' Reduced once per batch taken, whatever that batch's actual size.
                lRemaining -= gTask.AmountRecordsPerQuery
                SyncLock mCustomerParsedQueue
                    customerList = mCustomerParsedQueue.Dequeue()
                End SyncLock


                SendResponseToDatabase(customerList)
                customerList = New List(Of Customer)

                ' A second exit path after a write. The empty-queue branch above also exits once
                ' the reader has ended.
                If lRemaining <= 0 AndAlso Not GetRecordsThread.IsAlive AndAlso mCustomerParsedQueue.Count = 0 Then

                    Exit Do

                End If


            Loop

            Return True


        Catch ex As Exception

            glog.LogEntry(gError, "Populate Block MultiThreat Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reader thread for PopulateBlockMultiThreat. It starts the iterator, sets gtotalRecord and
    ''' mRecordCount from the first page, then continues until the count reaches the total,
    ''' enqueuing each parsed page under the queue lock. On a QuickBooks error it exits, leaving
    ''' gInternalQuickBooksError set for the consumer.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        Dim customerListTemp As New List(Of Customer)

        Try

            GetRecordAndDataStart(TableNameQB, qbTableName.Customer, True, "")

            If gInternalQuickBooksError Then

                Exit Sub

            End If

            mResponseQueue.Enqueue(gResponse)
            ' The total is set here, on the reader thread, from the first reply's returned and
            ' remaining counts.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek.ToString)
            WalkCustomerQueryRs(customerListTemp, mResponseQueue.Dequeue, False, False, False)
            SyncLock mCustomerParsedQueue
                mCustomerParsedQueue.Enqueue(customerListTemp)
            End SyncLock
            customerListTemp = New List(Of Customer)


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then

                Exit Sub

            End If


            Do While mRecordCount < gtotalRecord

                If gCancel Then

                    Exit Sub

                End If

                ' Same throttle as the ListID reader: waits while more than 10 raw replies are
                ' queued.
                Do While mResponseQueue.Count > 10

                    Thread.Sleep(100)

                Loop

                GetRecordAndDataStart(TableNameQB, qbTableName.Customer, False, gIteratorID)

                If gInternalQuickBooksError Then

                    Exit Sub

                End If

                mResponseQueue.Enqueue(gResponse)
                customerListTemp = New List(Of Customer)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek.ToString)
                WalkCustomerQueryRs(customerListTemp, mResponseQueue.Dequeue, False, False, False)
                SyncLock mCustomerParsedQueue
                    mCustomerParsedQueue.Enqueue(customerListTemp)
                End SyncLock
                ' Raised only after the page is enqueued, by the number of records this page
                ' returned.
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty page (records deleted meanwhile) ends the reader.
                If Integer.Parse(gRetCount) = 0 Then Exit Do


            Loop

        Catch ex As Exception

            ' As in the ListID reader, an abort or a cancel ends the thread without recording an
            ' error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then

                Exit Sub

            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb Customer  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")

        End Try

    End Sub

#End Region

#Region "Refresh Methods"

    ''' <summary>
    ''' Processes the deleted-customer list, then asks QuickBooks for changed customers and writes
    ''' them. On a QuickBooks internal error it switches to RefreshByListID and returns that result.
    ''' Otherwise it returns True only when the status is "0" and the records were sent.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing Customer Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Customer Table.")
            gRecordSent = 0
            customerList = New List(Of Customer)


            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            ' Deletions are processed before the refresh query, so they still apply even if that
            ' query fails.
            HandlesDeletedListFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Customer)


            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            If gInternalQuickBooksError Then

                glog.LogEntry(gInfo, "QuickBooks cannot handle a standard request on the table: Customer IxlaTra is switching to populate by ListID.", gMyName, False)
                RaiseEvent StatusEvent("IxlaTra is switching to refresh by ListID on the tableCustomer")

                ' The fallback's result is returned directly, and the rest of this method is
                ' skipped.
                Return RefreshByListID()

            End If

            ' An empty reply with no internal error counts as a failure and is logged with
            ' gStatusMessage.
            If gResponse = "" Then

                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing", gStatusMessage, "")

                Return False

            End If


            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then

                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)

                Return False

            ElseIf gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)
                WalkCustomerQueryRs(customerList, "", False, False, False)


                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If
                ' The total is the parsed count, and gRecordSent is reset so progress is measured
                ' against this refresh alone.
                gtotalRecord = customerList.Count
                gRecordSent = 0
                SendResponseToDatabase(customerList)

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                ' The status message is matched by exact text. This plain no-match means nothing
                ' changed, so it is logged as info without an error record, yet the method still
                ' returns False.
                glog.LogEntry(gInfo, "Customer table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)

                Return False

            ElseIf gStatusMessage = "Customer table. A query request did not find a matching object in QuickBooks" Then

                ' The table-prefixed no-match variant records an error and also logs the message
                ' as info.
                NewError(TableNameQB, "Refreshing", gStatusMessage, "")
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)

                Return False

            Else

                glog.LogEntry(gError, "Error Refreshing Customer table. " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing", gStatusMessage, "")

                Return False

            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error Refreshing Customer table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")

            Return False

        End Try

    End Function

#End Region

End Class
