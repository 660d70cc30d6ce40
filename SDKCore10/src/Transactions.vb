' Loads Transaction records from the source system's XML replies into the configured database,
' parsing each TransactionRet node into a Transaction object. Populate picks one of four paths:
' date-window chunks when NumberOfDayInChunk is positive, iterator blocks (single-threaded or with
' a producer thread) when the count exceeds AmountRecordsPerQuery, or a single request otherwise.
' RefreshFromQB sends one refresh request and can first process deleted transactions. All paths
' share module-level globals such as gResponse, gStatusCode, gRetCount, gtotalRecord and gCancel,
' so each reply must be read or parsed before the next request replaces it. Parsed lists go to
' SendResponseToDatabase, and gCancel is polled between steps, raising CancelEvent.
#Region "Import Directives"
Imports System.Xml
Imports System.Xml.XPath
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
#End Region

Partial Public Class Transactions
#Region "Constants"
    'Name of the table
    Public Const TableNameQB As String = "Transaction"
    ''' <summary>
    ''' The lower-case name is used for database work (CreateTable, DeleteRecordFromDB,
    ''' DeleteTxnRecordFromDB), while TableNameQB is used for requests, trace saves and error
    ''' records.
    ''' </summary>
    Public Const TableNameDB As String = "transaction"
    'Number referring to the enumTableName() list of properties
    Public Const EnumTableName As Enumerations.qbTableName = qbTableName.Transaction
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    'Public Declaration
    Public transactionList As New List(Of Transaction)
#End Region

#Region "Public Properties"
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Running count of records fetched in the block paths; each of those paths resets it to 0 and
    ''' compares it against gtotalRecord to decide when to stop.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Raw XML replies in the multi-threaded path; the fetching thread enqueues each reply and
    ''' dequeues it straight away to parse it, and pauses while more than 10 are held.
    ''' </summary>
    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the fetching thread (producer) and PopulateBlockMultiThreat (consumer);
    ''' every Enqueue and Dequeue on it is done inside SyncLock on the queue itself.
    ''' </summary>
    Private mTransactionParsedQueue As Queue(Of List(Of Transaction)) = New Queue(Of List(Of Transaction))
#End Region

#Region "Events"
    ''' <summary>
    ''' Progress text raised before and after each request and before each database send.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised just before returning False when gCancel is found set, and also when the database
    ''' connection cannot be opened.
    ''' </summary>
    Public Event CancelEvent()
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Full load. Returns False on cancel, an empty reply, status "-1", no connection or an
    ''' exception; returns True on success and also when the count is "0" or the status is neither
    ''' "-1" nor "0", so the caller moves on to the next table.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Transaction Table.", gMyName)
            RaiseEvent StatusEvent("Populating Transaction Table.")
            ' Counters and the list are reset so a rerun does not carry rows or progress from an
            ' earlier run.
            gRecordSent = 0
            transactionList = New List(Of Transaction)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date chunking takes precedence: the record count is not queried at all on that path.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            ' The count arrives as text in gRetCount, which is why it is compared with the string
            ' "0" below.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' TryParse also writes gtotalRecord. With a count of 2500 and
                ' AmountRecordsPerQuery of 1000 the block path is taken; with 800, or if the text
                ' does not parse, execution falls through to the single request below.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            ' PopulateBlockMultiThreat has no declared return type, so its result
                            ' is converted with CBool.
                            Return CBool(PopulateBlockMultiThreat())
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

                ' An empty reply is treated as a failed request; the reason is whatever
                ' gStatusMessage holds.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' The branches below read gStatusCode and gStatusMessage after this call on the
                ' reply just received.
                GetAttributes(TableNameQB)

                ' "-1" is an error and "0" is success; any other code skips to the warning
                ' messages below and still returns True.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkTransactionQueryRs(transactionList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Only in "del" append mode with no existing records: the table is either
                    ' rebuilt from scratch or emptied. This runs after the query and parse, so a
                    ' failed query returns before the table is touched.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB)
                    End If

                    ' The connection is opened only once the records are already parsed in memory.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The progress total is replaced by the parsed count, so the figure from
                    ' GetRecordCount no longer applies.
                    gtotalRecord = transactionList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(transactionList)
                    Return True
                End If
            End If

            ' Exact message match; this reply is treated as an empty or unsupported table rather
            ' than an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Transaction is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If

            ' Any other outcome is logged as a warning but still returns True.
            glog.LogEntry(gWarning, "Could not populate Transaction Table. " & gStatusMessage, gMyName)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Transaction  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load with a single request. Unlike Populate it neither prepares the table nor
    ''' opens a connection here, and it returns False for the "no change" messages as well as for
    ''' errors, so the return value alone does not tell failure from nothing to do.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Transaction Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Transaction Table.")
            gRecordSent = 0
            transactionList = New List(Of Transaction)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The deleted-transaction query uses the same shared reply and status globals, so it
            ' has to finish before the refresh request whose reply is parsed below; its own errors
            ' are caught inside and do not stop the refresh.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If

            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName)
                Return False
            ElseIf gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkTransactionQueryRs(transactionList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = transactionList.Count
                gRecordSent = 0
                SendResponseToDatabase(transactionList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Transaction table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "Transaction table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Transaction table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Transaction table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Producer/consumer load: GetRecordsFromQb fetches and parses blocks on a second thread while
    ''' this loop takes parsed lists from mTransactionParsedQueue and writes them, so fetching and
    ''' database writes overlap.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim ErrorMessage As String = ""
        ' Copied before the fetching thread starts. The stop condition below therefore uses the
        ' count from GetRecordCount, not the value the thread later writes into gtotalRecord.
        Dim totalRecord As Integer = gtotalRecord

        Try
            ' Queues and counter are recreated so nothing left over from an earlier run is
            ' consumed.
            mResponseQueue = New Queue(Of String)
            mTransactionParsedQueue = New Queue(Of List(Of Transaction))
            mRecordCount = 0
            transactionList = New List(Of Transaction)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Table preparation happens before the fetching thread starts, so no block is written
            ' before the delete or rebuild.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB)
            End If

            'Start pulling records from QuickBooks
            Dim qbThread = New Threading.Thread(AddressOf Me.GetRecordsFromQb)
            ' Fetching begins while the database connection is still being opened.
            qbThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            Do
                If gCancel Then
                    ' Abort ends the fetching thread; that thread's catch block recognises the
                    ' abort and exits without logging an error.
                    qbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Once the fetching thread has ended and its last block is taken, the loop ends.
                If Not qbThread.IsAlive AndAlso mTransactionParsedQueue.Count = 0 Then Exit Do

                ' The count is read without the lock; only the Dequeue is done under SyncLock.
                If mTransactionParsedQueue.Count <> 0 Then

                    'Send QB Response in Database
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        qbThread.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Send QB Response in Database
                    totalRecord -= gTask.AmountRecordsPerQuery
                    SyncLock mTransactionParsedQueue
                        transactionList = mTransactionParsedQueue.Dequeue
                    End SyncLock
                    ' Writes run on this thread one block at a time, while the other thread keeps
                    ' fetching.
                    SendResponseToDatabase(transactionList)
                    ' A fresh list is assigned so the block just written is not reused.
                    transactionList = New List(Of Transaction)
                    ' totalRecord drops by AmountRecordsPerQuery per block taken: 2500 becomes
                    ' 1500, 500, then -500, after which the loop ends as soon as the thread is
                    ' finished and the queue is empty.
                    If Not totalRecord > 0 AndAlso Not qbThread.IsAlive AndAlso mTransactionParsedQueue.Count = 0 Then Exit Do
                End If

            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Transaction  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the background thread. The first call starts an iterator; later calls continue it
    ''' with gIteratorID. It reads the same shared globals (gResponse, gRetCount,
    ''' gIteratorRemainingCount) that the request helpers fill.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim lTransactionList As New List(Of Transaction)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Transaction, True)
            ' The reply is queued immediately, then peeked for the trace save and dequeued for
            ' parsing, so this queue seldom holds more than one entry.
            mResponseQueue.Enqueue(gResponse)

            ' gtotalRecord is rebuilt from the first reply as the records returned plus the
            ' iterator's remaining count. With 1000 returned and 1500 remaining the total is 2500,
            ' and the loop below keeps fetching until mRecordCount reaches 2500, or until a reply
            ' comes back empty. This thread overwrites the same global that the consumer's
            ' progress events read.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkTransactionQueryRs(lTransactionList, mResponseQueue.Dequeue)
            SyncLock mTransactionParsedQueue
                mTransactionParsedQueue.Enqueue(lTransactionList)
            End SyncLock

            ' A new list is made after enqueueing so the list already handed to the consumer is
            ' not changed.
            lTransactionList = New List(Of Transaction)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' On cancel this thread only exits; the consumer loop is the one that raises
            ' CancelEvent.
            If gCancel Then
                Exit Sub
            End If

            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If

                ' Back-pressure: waits in 100 ms steps while more than 10 raw replies are queued.
                While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                ' False continues the existing iterator rather than starting a new one.
                GetRecordAndDataStart(TableNameQB, qbTableName.Transaction, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                lTransactionList = New List(Of Transaction)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkTransactionQueryRs(lTransactionList, mResponseQueue.Dequeue)
                SyncLock mTransactionParsedQueue
                    mTransactionParsedQueue.Enqueue(lTransactionList)
                End SyncLock

                ' The count is added before the zero test; an empty block ends fetching even if
                ' gtotalRecord has not been reached.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While
            End While

            Exit Sub

        Catch ex As Exception
            ' An abort or a cancel ends the thread quietly; any other error is logged and
            ' recorded, the thread ends, and the consumer stops once the queue is drained.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Transaction  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the task's date range into windows of NumberOfDayInChunk days and sends one request
    ''' per window, writing each window's records before moving on.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Dim ErrorMessage As String = ""
        Dim lToDate As String = ""
        Dim lNumberOfDayInChunk As Long
        Dim lDateMacro As qbReportDateMacro
        Dim lFromDate As String
        Dim lToDate1 As String

        Try
            gRecordSent = 0
            mRecordCount = 0
            transactionList = New List(Of Transaction)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Transaction Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If
            lToDate = ""
            lNumberOfDayInChunk = gTask.NumberOfDayInChunk

            ' For a date macro, FromDataMacroToDateRange is called with the macro and the task's
            ' dates; for Custom, the task's FromDate and ToDate are used as given.
            lDateMacro = gTask.DateMacro
            lFromDate = gTask.FromDate
            lToDate1 = gTask.ToDate
            If lDateMacro <> qbReportDateMacro.Custom And lDateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(lDateMacro, lFromDate, lToDate1)
            End If


            Do
                transactionList = New List(Of Transaction)
                ' gResponse is cleared so a stale reply from the previous window is not parsed
                ' again.
                gResponse = ""

                ' Window end is the start plus N days. With N = 7, a window starting on day 1 ends
                ' on day 8 and the next one starts on day 9, so each window covers N + 1 days
                ' inclusive.
                lToDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, lNumberOfDayInChunk, DateTime.Parse(lFromDate)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The overall end date is passed too, so the last window's request stops at
                ' ToDate.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, lFromDate, lToDate, lToDate1)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)

                ' A status other than "-1" or "0" skips writing this window, and the loop goes on
                ' to the next one.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkTransactionQueryRs(transactionList)
                    ' The progress total is set from gRowsAdded plus gRowsUpdated, and only when
                    ' the window returned records.
                    If transactionList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(transactionList)
                End If

                ' The loop ends once a chunk reaches or passes the end date. The last chunk's
                ' request stops at ToDate.
                If DateTime.Parse(lToDate) < DateTime.Parse(lToDate1) Then
                    ' The next window starts the day after the previous end, so no day is queried
                    ' twice.
                    lFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, DateTime.Parse(lToDate)).ToString)
                Else
                    Return True
                End If
            Loop

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkTransaction  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single-threaded iterator load: the first block is fetched and parsed before the table is
    ''' prepared and the connection opened, then later blocks are fetched and written one at a time.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Dim ErrorMessage As String = ""
        Try
            gRecordSent = 0
            mRecordCount = 0
            transactionList = New List(Of Transaction)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordAndDataStart(TableNameQB, qbTableName.Transaction, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkTransactionQueryRs(transactionList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(transactionList)

            ' The total comes from the first reply: 1000 returned plus 1500 remaining gives 2500,
            ' so with blocks of 1000 the loop sends two more requests (counts 2000, then 2500).
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)
            ' The running count, not the reply text, is what gets trace-saved here.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord
                transactionList = New List(Of Transaction)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Transaction, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the zero test, and the records are parsed only after
                ' it.
                mRecordCount += CInt(gRetCount)
                ' An empty block (records deleted meanwhile) ends the loop.
                If CInt(gRetCount) = 0 Then Exit While
                WalkTransactionQueryRs(transactionList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(transactionList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Transaction  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries deleted transactions, then, according to two independent flags, deletes the matching
    ''' rows from the database and/or writes the deleted records to the database; both can apply in
    ''' one run.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' lDell starts True and is checked after each DeleteTxnRecordFromDB call to
                    ' decide whether that record's data is logged under "TxnDeleted".
                    Dim lDell As Boolean = True
                    For Each lTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        DeleteTxnRecordFromDB(TableNameDB, lTxnDeletedRet.TxnID, lDell)
                        If lDell Then
                            glog.LogEntry(gInfo, CStr(lTxnDeletedRet.PrintData), "TxnDeleted")
                        End If
                    Next
                End If

                If gSendDeletedRecordsToDatabase Then
                    For Each lTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(lTxnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so RefreshFromQB continues with its
            ' refresh request.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Transaction table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the writer by database type; Azure uses the SQL Server routine, and any type without a
    ''' branch writes nothing. Exceptions are only logged here and do not reach the caller.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _transactionList As List(Of Transaction))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_transactionList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_transactionList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_transactionList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_transactionList)
                Case DatabaseType.Oracle
                    OraclePopulate(_transactionList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Transaction Response to database. " & ex.Message, gMyName)
        End Try
    End Sub
#End Region

#Region "Parsing"
    ''' <summary>
    ''' Parses _Response when given, otherwise gResponse. Only the first TransactionQueryRs element
    ''' is used, and the status test reads the shared gStatusCode, not this document.
    ''' </summary>
    Private Sub WalkTransactionQueryRs(ByVal _transactionList As List(Of Transaction), Optional ByVal _Response As String = "")
        Try
            If gCancel Then Exit Sub

            Dim responseXmlDoc As New XmlDocument
            ' No external resources are resolved while loading the reply.
            responseXmlDoc.XmlResolver = Nothing
            If _Response <> "" Then
                responseXmlDoc.LoadXml(_Response)
            Else
                responseXmlDoc.LoadXml(gResponse)
            End If

            Dim transactionQueryRsList As XmlNodeList = responseXmlDoc.GetElementsByTagName("TransactionQueryRs")
            If transactionQueryRsList.Count > 0 Then
                gResponseNode = transactionQueryRsList.Item(0)
                ' A non-numeric gStatusCode makes Convert.ToInt32 throw, which is caught and
                ' logged below.
                If Not Convert.ToInt32(gStatusCode) < 0 Then
                    ' "//TransactionRet" is an absolute XPath, so it matches every TransactionRet
                    ' in the whole document, not only those under gResponseNode.
                    Dim transactionRetList As XmlNodeList = gResponseNode.SelectNodes("//TransactionRet")
                    Dim i As Integer
                    For i = 0 To transactionRetList.Count - 1
                        ' A cancel during the loop leaves the list with the records parsed so far.
                        If gCancel Then Exit Sub
                        Dim transactionRetNode As XmlNode = transactionRetList.Item(i)
                        WalkTransactionRet(transactionRetNode, _transactionList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Transaction Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransactionQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Maps child elements of one TransactionRet to a new Transaction; any element that is absent
    ''' leaves its property at the default value.
    ''' </summary>
    Private Sub WalkTransactionRet(ByVal TransactionRet As XmlNode, ByVal _transactionList As List(Of Transaction))
        Try
            If gCancel Then Exit Sub
            If TransactionRet Is Nothing Then Exit Sub

            Dim lTransaction As New Transaction
            With lTransaction
                If TransactionRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = TransactionRet.SelectSingleNode("./TxnID").InnerText
                If TransactionRet.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = TransactionRet.SelectSingleNode("./TxnType").InnerText
                If TransactionRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = TransactionRet.SelectSingleNode("./TxnLineID").InnerText
                ' Time and date fields go through DateTimeFromQBToDB; the other fields are
                ' assigned from InnerText unchanged.
                If TransactionRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(TransactionRet.SelectSingleNode("./TimeCreated").InnerText)
                If TransactionRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(TransactionRet.SelectSingleNode("./TimeModified").InnerText)

                ' Each reference element is checked first, and its ListID and FullName are read
                ' only if present.
                If TransactionRet.SelectSingleNode("./EntityRef") IsNot Nothing Then
                    If TransactionRet.SelectSingleNode("./EntityRef/ListID") IsNot Nothing Then .EntityRef_ListID = TransactionRet.SelectSingleNode("./EntityRef/ListID").InnerText
                    If TransactionRet.SelectSingleNode("./EntityRef/FullName") IsNot Nothing Then .EntityRef_FullName = TransactionRet.SelectSingleNode("./EntityRef/FullName").InnerText
                End If

                If TransactionRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                    If TransactionRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = TransactionRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    If TransactionRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = TransactionRet.SelectSingleNode("./AccountRef/FullName").InnerText
                End If

                If TransactionRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(TransactionRet.SelectSingleNode("./TxnDate").InnerText)
                If TransactionRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = TransactionRet.SelectSingleNode("./RefNumber").InnerText
                If TransactionRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = TransactionRet.SelectSingleNode("./Amount").InnerText

                If TransactionRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If TransactionRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = TransactionRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If TransactionRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = TransactionRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If

                If TransactionRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = TransactionRet.SelectSingleNode("./ExchangeRate").InnerText
                If TransactionRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then .AmountInHomeCurrency = TransactionRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If TransactionRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = TransactionRet.SelectSingleNode("./Memo").InnerText
            End With

            ' The record is added only when every field was read without an exception; a failure
            ' drops the whole record and is logged and recorded.
            _transactionList.Add(lTransaction)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransactionRet", ex.Message)
        End Try
    End Sub
#End Region

End Class
