#Region "Imports"

Imports Enumerations

Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Threading

#End Region

Partial Public Class SalesReceipts
#Region "Public Variables"


    Public salesReceiptList As New List(Of SalesReceipt) 'List to hold SalesReceipt records
    Public salesReceiptListToUpd As New List(Of SalesReceipt) 'List to hold SalesReceipt records
    ''' <summary>
    ''' Name used in QuickBooks requests, while TableNameDB is the lowercase database table name.
    ''' </summary>
    Public Const TableNameQB As String = "SalesReceipt"
    Public Const TableNameDB As String = "salesreceipt"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.SalesReceipt
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
#End Region

#Region "Private Variables"



    Private mRecordCount As Integer = 0   'Holds the return count of records

    Private mResponseQueue As New Queue(Of String) 'List to hold the response 
    ''' <summary>
    ''' Filled by GetRecordsFromQb on the fetch thread and drained by PopulateBlockMultiThreat.
    ''' </summary>
    Private mSalesReceiptParsedQueue As New Queue(Of List(Of SalesReceipt)) 'List to holds the parsed objects before they are added to the database

#End Region

#Region "SalesReceipt Populate"

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    '''   Populates SalesReceipt table without a date range.
    '''   Uses Microsoft conformant date time format, 2016-06-16T15:36:45-07:00.
    '''   Note: Populate sets the table record count, totalRecord. 
    '''         This is the record count on the QuickBooks side. 
    '''         This value is used in the display status updates on the number or records updated.
    ''' </summary>
    ''' <returns>Boolean Return True for success or False for failure</returns>
    ''' <remarks>All Populate routines need to be routed by the Populate method in Populates.vb.</remarks>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating SalesReceipt Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesReceipt Table.")
            ' Reset so progress counts start from zero for this populate.
            gRecordSent = 0 'Reset Record Sent
            salesReceiptList = New List(Of SalesReceipt) 'Initialize salesReceiptList to a new list
            '--------------------------------------------------
            'Get record count
            '--------------------------------------------------

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date chunking takes priority over every other mode and skips the record count query
            ' entirely.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            GetRecordCount(TableNameQB, Enumerations.qbTableName.SalesReceipt)

            ' A zero count skips straight to the status check at the end of the function, which
            ' returns True.
            If gRetCount = "0" Then

            Else
                'Create the tableResponse for processing

                ' Use this function if you need to split the populate process
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Block loading is used only when the count exceeds one query's size. If the
                    ' count does not parse, the single request below is used instead.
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

                SendRequestToQB(TableNameQB, Enumerations.qbTableName.SalesReceipt)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Now let's process the tableResponse

                If gResponse = "" Then 'if response is blank, something went wrong and we need to send an error message
                    glog.LogEntry(gError, "SalesReceipt: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'Even though we should be able to get the attributes from calling GetRecordCount and sending the request
                'Check here for actions status "0" on the attributes
                'This is not needed if you passed the response to the parser before calling GetRecordCount, because the parser calls GetRecordCount
                GetAttributes(TableNameQB)
                ' GetAttributes sets gStatusCode. Here -1 fails the populate, 0 loads the records,
                ' and any other code falls through to the warning at the end, which returns True.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesReceipt: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    WalkSalesReceiptQueryRs(salesReceiptList, "", False, False)


                    'You can pass a fully populated salesReceiptList into the following function 
                    'and possibly fully populate your database with ONE function call

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' In "del" mode with no existing records, the header table and both line
                    ' tables are either recreated or emptied. Any other mode keeps their rows.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlineret", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlinegroupret", gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("salesreceiptlineret", True)
                        DeleteRecordFromDB("salesreceiptlinegroupret", True)
                    End If

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating SalesReceipt Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Progress is measured against the records actually parsed, not the count
                    ' QuickBooks reported.
                    gtotalRecord = salesReceiptList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(salesReceiptList)
                    Return True
                End If 'gStatusCode = "0" Then


            End If 'grecord count. <> 0
            'If we get here then we have an error, determine if it is just empty list from Qb or a real error
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' An empty result from QuickBooks is not treated as a failure.
                glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            ' Other non-fatal statuses are logged as warnings and still count as success.
            glog.LogEntry(gWarning, "Could not populate SalesReceipt Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating SalesReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try

    End Function

    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0 'Reset Record Sent Populatesd
            mRecordCount = 0 'Reset the Record Count 

            salesReceiptList = New List(Of SalesReceipt) 'Initialize salesreceiptList To a new list

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Tables are prepared once, before the first window, so later windows append to what
            ' earlier ones wrote.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesreceiptlineret", True)
                DeleteRecordFromDB("salesreceiptlinegroupret", True)
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating SalesReceipt Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating SalesReceipt Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Prepare for loop 
            Dim dateTime1 As String = ""
            ' Width of each date window in days. With FromDate 2016-01-01 and 30 days, the first
            ' request covers 2016-01-01 to 2016-01-31 and the next starts on 2016-02-01.
            Dim chunkInDay As Long = gTask.NumberOfDayInChunk

            'get the date range in Quickbooks format so it can be used on the requests
            Dim tempFromDate As String = gTask.FromDate
            Dim tempToDate As String = gTask.ToDate
            ' A date macro, when set, replaces FromDate and ToDate with the range it stands for.
            If gTask.DateMacro <> Enumerations.qbReportDateMacro.Custom And gTask.DateMacro <> Enumerations.qbReportDateMacro.Custom Then FromDataMacroToDateRange(gTask.DateMacro, tempFromDate, tempToDate)

            'here we are spliting date 

            While (True)

                salesReceiptList = New List(Of SalesReceipt) 'Initialize salesreceiptList To a new list
                ' Cleared on each pass so one window's response is not reused for the next.
                gResponse = "" 'Initialize tableResponse 

                ' Calculate the date 
                dateTime1 = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, chunkInDay, DateTime.Parse(tempFromDate)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, Enumerations.qbTableName.SalesReceipt, tempFromDate, dateTime1, tempToDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' Only status -1 stops the whole loop. Other non-zero statuses skip this window
                ' and go on to the next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "SalesReceipt: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    WalkSalesReceiptQueryRs(salesReceiptList, "", False, False)

                    If salesReceiptList.Count > 0 Then
                        ' Only non-empty windows update gtotalRecord, which is set to the rows
                        ' added plus the rows updated so far.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    'Send Response To Database 

                    SendResponseToDatabase(salesReceiptList)
                End If

                ' Windows end inclusively, so the next one starts a day after dateTime1. The last
                ' window's query stops at ToDate, and the loop stops once dateTime1 reaches ToDate.
                If Date.Compare(DateTime.Parse(dateTime1), DateTime.Parse(tempToDate)) < 0 Then  ' dateTime1 < tempToDate 
                    ' Prepare for the next request 
                    tempFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(dateTime1)).ToString)
                Else
                    Return True
                End If
            End While

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkSalesReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Producer and consumer pair: GetRecordsFromQb runs on a second thread and fills
    ''' mSalesReceiptParsedQueue with parsed blocks, while this loop dequeues each block and writes
    ''' it to the database.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        'Dimension response for Error handling
        Dim tableResponse As String = ""

        'Setting the global to a local variable
        Dim totalRecords = gtotalRecord

        Try
            mResponseQueue = New Queue(Of String) 'Initialize List to hold the response 
            mSalesReceiptParsedQueue = New Queue(Of List(Of SalesReceipt))
            mRecordCount = 0

            salesReceiptList = New List(Of SalesReceipt) 'Initialize salesreceiptList to a new list

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Delete record from database if first block

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesreceiptlineret", True)
                DeleteRecordFromDB("salesreceiptlinegroupret", True)
            End If

            'See if we starting a new thread, for getting the records from QuickBooks in another thread 
            ' Outer thread needs to be opened outside of the while loop 

            Dim tGetFromQuickBooks As New Threading.Thread(AddressOf GetRecordsFromQb)
            ' The fetch thread starts before the database connection is opened, so QuickBooks
            ' requests overlap with connecting.
            tGetFromQuickBooks.Start() 'runs the thread of Getting the records from Quickbooks

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating SalesReceipt Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            'Wait while GetRecordsFromQb adds a parsed list to mSalesReceiptParsedQueue,
            'then send it to the database.

            While True
                If gCancel Then
                    ' Abort makes the fetch thread throw; its handler recognises the abort message
                    ' and exits without logging an error.
                    tGetFromQuickBooks.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                ElseIf mSalesReceiptParsedQueue.Count = 0 Then
                    ' Once the fetch thread has ended and its last block is taken, the loop ends.
                    If Not tGetFromQuickBooks.IsAlive AndAlso mSalesReceiptParsedQueue.Count = 0 Then Exit While
                    ' Nothing parsed yet, so poll the queue again.
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    tGetFromQuickBooks.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Getting the record count.

                totalRecords -= gTask.AmountRecordsPerQuery

                'Getting the next parsed list
                SyncLock mSalesReceiptParsedQueue
                    salesReceiptList = mSalesReceiptParsedQueue.Dequeue
                End SyncLock

                'Send it to the Database. 
                SendResponseToDatabase(salesReceiptList)

                'creating a new list
                salesReceiptList = New List(Of SalesReceipt) 'Initialize salesreceiptList To a new list

                ' One pass per block of AmountRecordsPerQuery, e.g. 2500 records at 1000 per query
                ' leaves 1500, 500, then -500, so three blocks are written before the loop exits.
                If totalRecords > 0 OrElse tGetFromQuickBooks.IsAlive OrElse mSalesReceiptParsedQueue.Count > 0 Then Continue While
                Exit While

            End While

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat SalesReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the background thread. The first call opens a QuickBooks iterator and later calls
    ''' continue it through gIteratorID.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim mSalesReceiptList As New List(Of SalesReceipt)
        Try
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.SalesReceipt, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' Total is the records returned plus those still left in the iterator, e.g. 1000
            ' returned and 1500 remaining gives 2500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek traces the raw response before Dequeue removes it for parsing, so these two
            ' lines must stay in this order.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkSalesReceiptQueryRs(mSalesReceiptList, mResponseQueue.Dequeue, False, False)
            SyncLock mSalesReceiptParsedQueue
                mSalesReceiptParsedQueue.Enqueue(mSalesReceiptList)
            End SyncLock
            mSalesReceiptList = New List(Of SalesReceipt)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                Exit Sub
            End If

            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                ElseIf mResponseQueue.Count > 10 Then
                    System.Threading.Thread.Sleep(100)
                    Continue While
                End If

                'Request next block
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.SalesReceipt, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                'Process result
                mSalesReceiptList = New List(Of SalesReceipt)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkSalesReceiptQueryRs(mSalesReceiptList, mResponseQueue.Dequeue, False, False)
                SyncLock mSalesReceiptParsedQueue
                    mSalesReceiptParsedQueue.Enqueue(mSalesReceiptList)
                End SyncLock
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty block (receipts deleted meanwhile) ends the fetch as well.
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' A cancel or an abort from the consumer loop is an expected stop, not an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
