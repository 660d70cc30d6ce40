Imports System.Threading
Imports EDDB

Partial Public Class Bills


    Private billList As New List(Of Bill)
    Private billListToUpd As New List(Of Bill)

    ''' <summary>
    ''' TableNameQB names the request and error entries; TableNameDB names the database table to
    ''' create or clear.
    ''' </summary>
    Public Const TableNameQB As String = "Bill"
    Public Const TableNameDB As String = "bill"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Bill
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    'declare the event to send status messages to the DataProvider
    Public Event StatusEvent As StatusEventEventHandler
    'declare the event to send the processed records to the DataProvider
    Public Event RecordEvent As RecordEventEventHandler
    'declare the event that cancels the process
    Public Event CancelEvent As CancelEventEventHandler
    'declare the event that indicates a child table to populate. 
    Public Event ChildTableEvent As ChildTableEventEventHandler
    'declare the event that indicates a child record to populate. 
    Public Event ChildRecordEvent As ChildRecordEventEventHandler


    ''this variable is used to hold the responses from quickbooks
    Private mResponseQueue As New Queue(Of String)
    ''this variable is used to hold the list of bills parsed and ready to send to the database
    Private mBillParsedQueue As New Queue(Of List(Of Bill))
    ''this variable is used to hold the amount of bills downloaded.
    Private mRecordCount As Integer = 0

    ''' <summary>
    '''  Populates the Bill table
    ''' </summary>
    ''' <returns>Returns True if sucessful or False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating Bill Table.", gMyName, False)


            RaiseEvent StatusEvent("Populating Bill Table.")

            gRecordSent = 0

            billList = New List(Of Bill)


            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date-chunk mode takes precedence over every other mode, so the record count is never
            ' queried when NumberOfDayInChunk is above zero.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            'get the record count for the table 
            GetRecordCount(TableNameQB, Enumerations.qbTableName.Bill)

            ''if there are no bills then no need to run the query for Bills
            If gRetCount <> "0" Then

                ' 1.0.1.0 - Modification a request to QuickBooks was added in the case that the RetCount doesn't work.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ''if the amount of Bills returned is over the maximum amount of records per qwuery the use the 
                    ''walk process. If not then get all the bills from QuickBooks by sending a request.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' Paging is used only when the count parses and exceeds
                        ' AmountRecordsPerQuery; an unparsable count or a smaller one falls
                        ' through to a single request for all bills.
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

                SendRequestToQB(TableNameQB, Enumerations.qbTableName.Bill)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ''Check if the response is empty. If it is then bills are not supported.
                If gResponse = "" Then
                    ' An empty response is treated as an unsupported or locked table and fails the
                    ' populate.
                    glog.LogEntry(gError, "Bill: " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, "Populate", "Table is not supported for your version of QuickBooks or it was open on QuickBooks at the moment that was queried.", "")
                    Return False
                End If

                '4.  If there is no error in the response, then it need to 
                ''   process Bill Query Response

                GetAttributes(TableNameQB)


                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Bill: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Only status "0" is parsed and sent; any other code except "-1" drops to the
                ' message check below.
                If gStatusCode = "0" Then


                    'Genarate final trace file and save it.
                    TracePopulateSave(TableNameQB, "")

                    'walk the Bill record set returned and 
                    'populate the Bill table 
                    WalkBillQueryRs(billList, "", False, False)


                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Existing rows are cleared only in "del" mode when gTableHasRecords is False:
                    ' the table is dropped and recreated when building from scratch, otherwise its
                    ' rows are deleted.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        'create (Drop if existing and create), do not preserve existing data
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        'UpdateData
                        DeleteRecordFromDB(TableNameDB, True)

                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Bill Table. NO database connection.", gMyName, False)
                        ''stop Populate
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is reset to the parsed list so progress counts only bills actually
                    ' being sent.
                    gtotalRecord = billList.Count
                    gRecordSent = 0

                    'commit the Bill record to DB
                    Call SendResponseToDatabase(billList)

                    Return True


                End If

            End If

            ' Both branches return True, so an empty or unreadable Bill table is logged as a
            ' warning and does not fail the overall run.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Bill is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Bill Table. " & gStatusMessage, gMyName, False)
                Return True
            End If

        Catch exception As Exception

            glog.LogEntry(gError, "Error Populating Bill  Table. " & exception.Message, gMyName, False)
            NewError(TableNameQB, "Populate", "Error Populating  Bill   Table. " & exception.Message, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Downloads bills in consecutive date windows of NumberOfDayInChunk days and sends each window
    ''' to the database before requesting the next.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0

            billList = New List(Of Bill)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                'create (Drop if existing and create), do not preserve existing data
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                'UpdateData
                DeleteRecordFromDB(TableNameDB, True)

            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Bill Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Bill Table. NO database connection.", "")
                ''stop Populate
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim toDate As String = "", daysaddedtodate As Long = gTask.NumberOfDayInChunk
            Dim dateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro

            Dim fromDate As String = gTask.FromDate
            Dim endDate As String = gTask.ToDate

            ' The Custom and All macros keep the task's own FromDate and ToDate; any other macro is
            ' converted into a date range first.
            If dateMacro <> Enumerations.qbReportDateMacro.Custom And dateMacro <> Enumerations.qbReportDateMacro.All Then
                FromDataMacroToDateRange(dateMacro, fromDate, endDate)
            End If

            Do

                billList = New List(Of Bill)

                ' Cleared so each window starts without the previous window's response.
                gResponse = ""

                ' Windows are inclusive, for example with NumberOfDayInChunk 30 each window covers
                ' 31 days because the next start is the previous end plus one day.
                toDate = gXmlBuilder.QBFormatDate((DateAdd(DateInterval.Day, daysaddedtodate, DateTime.Parse(fromDate)).ToString))

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, Enumerations.qbTableName.Bill, fromDate, toDate, endDate)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)


                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Bill: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then


                    'Genarate final trace file and save it.
                    TracePopulateSave(TableNameQB, "")

                    ''get all the records
                    WalkBillQueryRs(billList, "", False, False)

                    If billList.Count > 0 Then

                        ' Only set when the window returned bills, so an empty window keeps the
                        ' previous total.
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated

                    End If


                    'commit the Bill record to DB
                    Call SendResponseToDatabase(billList)


                End If

                ' The loop stops after the first window whose end reaches or passes the range end.
                ' The last window's query stops at that end.
                If DateTime.Parse(toDate) >= DateTime.Parse(endDate) Then
                    Return True
                End If

                fromDate = gXmlBuilder.QBFormatDate((DateAdd(DateInterval.Day, 1, DateTime.Parse(toDate)).ToString))

            Loop

        Catch exception As Exception

            glog.LogEntry(gError, "Error Populating Block Date In ChunkBill  Table. " & exception.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", exception.Message)
            Return False

        End Try

    End Function

    ''' <summary>
    '''  This function is used to populate the Bill Table in block when the number of bills
    '''   are larger than the gTask.AmountRecordsPerQuery
    '''   
    ''' The Total of Bill returned will depend on the gRetCount obtained in the Populate method. 
    ''' </summary>
    ''' <returns>Returns True if sucessful or False otherwise.</returns>
    ''' <remarks></remarks>
    Private Function PopulateBlockMultiThreat() As Object
        ' Decreased by one page size per list sent, for example 2,500 bills at 1,000 per query
        ' gives 1,500, 500, then -500, so three lists are written.
        Dim TotalRecordLeft As Integer = gtotalRecord

        Try
            ''initialize the variable
            mResponseQueue = New Queue(Of String)
            mBillParsedQueue = New Queue(Of List(Of Bill))
            mRecordCount = 0
            ''creating a new instance for bill list.
            billList = New List(Of Bill)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                'create (Drop if existing and create), do not preserve existing data
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                'UpdateData
                DeleteRecordFromDB(TableNameDB, True)

            End If

            'creating a process to download the bills from Quickbooks

            Dim t As New Thread(AddressOf GetRecordsFromQb)
            ' The download runs on this thread while the caller's thread writes parsed pages to
            ' the database as they appear in mBillParsedQueue.
            t.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Bill Table. NO database connection.", gMyName, False)
                ''stop Populate
                RaiseEvent CancelEvent()
                Return False
            End If


            'this process is intended to send the bill to the database.
            While TotalRecordLeft > 0 OrElse t.IsAlive OrElse mBillParsedQueue.Count > 0
                ' On cancellation the download thread is aborted before CancelEvent is raised, so
                ' it stops requesting pages.
                If gCancel Then
                    '2.0.0.2 - fecha 08-17-2016
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Once the download thread has ended and its last page is taken, the loop ends.
                If Not t.IsAlive AndAlso mBillParsedQueue.Count = 0 Then Exit While
                ''if the bill queue is there no need to send records to the database.
                If mBillParsedQueue.Count = 0 Then Continue While

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'decrease teh bill total left to know when the proces will stop and stablishing the counts to show 
                ' the status of the cycle. 
                TotalRecordLeft -= gTask.AmountRecordsPerQuery
                'get the bills.
                SyncLock mBillParsedQueue
                    billList = mBillParsedQueue.Dequeue()
                End SyncLock

                ''send the bills to the database.
                SendResponseToDatabase(billList)
                ''creating a new list to get the next values from Quickbooks
                billList = New List(Of Bill)

            End While
            Return True


        Catch exception As Exception

            glog.LogEntry(gError, "Populate Block MultiThreat Bill  Table. " & exception.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", exception.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Get the bills from qUICKBOOKS
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetRecordsFromQb()
        Dim parsedBillList As New List(Of Bill)
        Try

            ''get the first value from quickbooks and start the iterator
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Bill, True, "")
            'put this value in the queue to be sent to the database
            mResponseQueue.Enqueue(gResponse)
            'taking into account the values left
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ''counting the values currently in the iterator
            mRecordCount = Integer.Parse(gRetCount)
            'generate the trace
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            'parse teh bills values 
            WalkBillQueryRs(parsedBillList, mResponseQueue.Dequeue, False, False)
            'put the parsed values in the queue to send them to the database
            SyncLock mBillParsedQueue
                mBillParsedQueue.Enqueue(parsedBillList)
            End SyncLock
            'start a new list to get the values from quickbooks
            parsedBillList = New List(Of Bill)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' The first page is already queued, so cancelling here still lets the writer send it.
            If gCancel Then Exit Sub
            'starts a cycle to get all vales until they are all consumed.
            While mRecordCount < gtotalRecord


                If gCancel Then
                    '2.0.0.2 fecha 08-17-2016
                    Exit Sub
                End If
                'if the queue is over the values established to be hold, it will get in a stop cycle in orde
                'to give time to the database to consume the values.
                While mResponseQueue.Count > 10
                    ' Polls every 100 ms while more than 10 raw responses are waiting.
                    Thread.Sleep(100)
                End While
                'keep getting values from quickbooks and start the cycle until all values are consumed.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Bill, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A fresh list per page keeps each queued list separate from the one being filled
                ' next.
                parsedBillList = New List(Of Bill)
                'generate the trace
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                'parse the bills 
                WalkBillQueryRs(parsedBillList, mResponseQueue.Dequeue, False, False)
                'send the bills to the db
                SyncLock mBillParsedQueue
                    mBillParsedQueue.Enqueue(parsedBillList)
                End SyncLock
                'How many bills are left
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty page ends the download.
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While


        Catch exception As Exception

            '1.0.0.6 - Line below use to verify the problem with the alert message showing error when closing the application.
            If exception.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub

            ' Reached only when the exception is neither a thread abort nor a cancellation.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Bill  Table. " & exception.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", exception.Message, "")
        End Try

    End Sub


End Class
