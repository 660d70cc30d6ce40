' Fills the creditmemo database table and its creditmemolineret and creditmemolinegroupret line
' tables from QuickBooks credit memo query responses. Populate picks one of four paths. Date
' chunks are used when the task sets days per chunk. If the record count exceeds the per-query
' amount, it uses a fetch thread feeding a send loop when multithreading is on, or PopulateBlock
' otherwise. In all other cases it runs a single query. The steps pass results through shared
' globals: a request fills gResponse, GetAttributes then sets gStatusCode and gStatusMessage, and
' only after a "0" status is the response parsed and sent. Progress, cancellation and database
' activity are reported through the events below, and gCancel is polled between steps.
Imports SDKCore10.Enumerations
Imports SDKDB10
Imports System.Collections.ObjectModel
''' <summary>
''' CreditMemos collection class.
''' </summary>
Partial Public Class CreditMemos
    ''' <summary>
    ''' Working list that WalkCreditMemoQueryRs fills and SendResponseToDatabase writes out. Each
    ''' path assigns a new list before a query or page instead of clearing this one.
    ''' </summary>
    Public creditMemoList As New List(Of CreditMemo)
    Public creditMemoListToUpd As New List(Of CreditMemo)
    ''' <summary>
    ''' TableNameQB is the name passed to the QuickBooks request, parse, trace and error helpers.
    ''' TableNameDB names only the main database table; the two line tables are named by literals.
    ''' </summary>
    Public Const TableNameQB As String = "CreditMemo"
    Public Const TableNameDB As String = "creditmemo"
    Public Const EnumTableName As qbTableName = qbTableName.CreditMemo
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records fetched by the iterator. The chunk and multithreaded paths reset
    ''' it, and GetRecordsFromQb advances it page by page.
    ''' </summary>
    Private mRecordCount As Integer = 0

    ''' <summary>
    ''' Status event which is raised when the object's progress changes.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    ''' <summary>
    ''' Record event which is raised when the object's backend database records are added, updated, or deleted.
    ''' </summary>
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' Cancel event which is raised when the object is successfully cancelled.
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler
    ''' <summary>
    ''' Child table event which is raised when the object's child table (table which are generated from current object) are populated.
    ''' </summary>
    Public Event ChildTableEvent As ChildTableEventEventHandler
    ''' <summary>
    ''' Child record event which is raised when the object's child tables update records on the database.
    ''' </summary>
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Populate the object from the QuickBooks company file.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating CreditMemo Table.", gMyName)
            RaiseEvent StatusEvent("Populating CreditMemo Table.")
            ' Resets the shared sent-record counter so progress for this table starts from zero.
            gRecordSent = 0
            creditMemoList = New List(Of CreditMemo)()

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Each gCancel check raises CancelEvent and returns False, so a cancel only takes
            ' effect at these points between steps.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The date-chunk setting wins over everything else, and no record count is queried for
            ' it.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()

            Else

                ' GetRecordCount leaves the count as a string in gRetCount. A count of "0" skips
                ' all querying and falls through to the message checks at the end, which return
                ' True.
                GetRecordCount(TableNameQB, qbTableName.CreditMemo)
                If gRetCount = "0" Then
                Else
                    ' If gRetCount is not numeric, TryParse fails and the single-query path below
                    ' still runs. A count must be strictly greater than the per-query amount to
                    ' use a block path: 5000 against 1000 does, while 1000 against 1000 stays
                    ' single.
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


                    SendRequestToQB(TableNameQB, qbTableName.CreditMemo)
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    ' An empty gResponse means no reply came back; gStatusMessage holds the reason
                    ' to log.
                    If gResponse = "" Then
                        glog.LogEntry(gError, "CreditMemo: " & gStatusMessage, gMyName)
                        Return False
                    Else

                        ' A status of "-1" is a failure. Any code other than "-1" or "0" skips
                        ' both branches and reaches the warning at the end, so Populate still
                        ' returns True.
                        GetAttributes(TableNameQB)

                        If gStatusCode = "-1" Then
                            glog.LogEntry(gError, "CreditMemo: " & gStatusMessage, gMyName)
                            Return False
                        End If
                        If gStatusCode = "0" Then

                            TracePopulateSave(TableNameQB)
                            WalkCreditMemoQueryRs(creditMemoList)


                            RaiseEvent StatusEvent("Sending records to database")
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Return False
                            End If

                            ' The tables are reset only in "del" mode when the table has no
                            ' records: rebuilt with CreateTable when creating from scratch,
                            ' otherwise emptied row by row. Here this runs after the QuickBooks
                            ' query succeeded, so a failed query leaves the existing rows in
                            ' place.
                            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolineret", gConnectionString)
                                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolinegroupret", gConnectionString)
                            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                                Call DeleteRecordFromDB(TableNameDB)
                                Call DeleteRecordFromDB("creditmemolineret")
                                Call DeleteRecordFromDB("creditmemolinegroupret")
                            End If

                            If Not OpenDatabaseConnection() Then
                                glog.LogEntry(gError, "Error Populating CreditMemo Table. NO database connection.", gMyName)
                                RaiseEvent CancelEvent()
                                Return False
                            End If

                            ' The total is reset to the number of records actually parsed, so
                            ' progress is measured against what is sent rather than against the
                            ' earlier count query.
                            gtotalRecord = creditMemoList.Count
                            gRecordSent = 0

                            SendResponseToDatabase(creditMemoList)

                            Return True
                        End If
                    End If

                End If
            End If




            ' Reached when the count was "0" or the status code was neither "0" nor "-1". Both
            ' cases return True, so an empty or unsupported table ends the run without a failure
            ' and only the logged message differs.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate CreditMemo Table. " & gStatusMessage,
                          gMyName)
            Return True

        Catch ex As Exception
            ' Any exception is both logged and recorded through NewError before returning False.
            glog.LogEntry(gError, "Error Populating CreditMemo  Table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "Populate", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Walks the task's date range in consecutive windows, querying and sending each window's
    ''' credit memos before moving to the next. The tables are reset and the connection is opened
    ''' once, before the first window.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0

            mRecordCount = 0

            creditMemoList = New List(Of CreditMemo)()


            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                Call DeleteRecordFromDB(TableNameDB)
                Call DeleteRecordFromDB("creditmemolineret")
                Call DeleteRecordFromDB("creditmemolinegroupret")
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditMemo Table. NO database connection.", gMyName)
                Call NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating CreditMemo Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim ToDate As String = ""
            Dim DateToSet As String

            Dim DaysInChunk As Long = gTask.NumberOfDayInChunk

            Dim qbReportDateMacro As qbReportDateMacro = gTask.DateMacro
            Dim FromDate As String = gTask.FromDate
            Dim gToDate As String = gTask.ToDate
            ' Any macro other than All is resolved into an explicit range,
            ' replacing the task's FromDate and ToDate.
            If qbReportDateMacro <> qbReportDateMacro.All And qbReportDateMacro <> qbReportDateMacro.All Then
                ' The macro is compared with All twice, so only a non-All macro overrides the
                ' task's explicit dates.
                FromDataMacroToDateRange(qbReportDateMacro, FromDate, gToDate)
            End If

            While True

                ' A fresh list per window means each SendResponseToDatabase call writes only that
                ' window's records. gResponse is cleared before every request.
                creditMemoList = New List(Of CreditMemo)()

                gResponse = ""

                ' Each window ends DaysInChunk days after its start. With DaysInChunk 7 and a
                ' window starting on day 1, ToDate is day 8.
                DateToSet = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, DaysInChunk, CDate(FromDate)).ToString)

                ToDate = DateToSet

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                SendRequestToQB_CustomDateRange(TableNameQB, qbTableName.CreditMemo, FromDate, ToDate, gToDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                GetAttributes(TableNameQB)

                ' A "-1" status ends the whole run with False, though earlier windows are already
                ' in the database. Any other non-"0" status skips this window and moves on to the
                ' next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "CreditMemo: " & gStatusMessage, gMyName)
                    Return False
                End If

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB)
                    WalkCreditMemoQueryRs(creditMemoList)

                    If creditMemoList.Count > 0 Then
                        ' For a non-empty window, the total is set from the running added and
                        ' updated counts before sending.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(creditMemoList)
                End If

                ' The last chunk's query stops at the overall end date; the loop stops once
                ' ToDate reaches or passes it.
                If CDate(ToDate) >= CDate(gToDate) Then
                    Return True
                Else
                    ' The next window starts the day after ToDate, so windows do not overlap.
                    ' Continuing the example, the second window runs from day 9 to day 16.
                    FromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString)
                End If

            End While

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkCreditMemo  Table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)

            Return False
        End Try

    End Function

    Private mResponseQueue As New Queue(Of String)
    Private mCreditMemoParsedQueue As New Queue(Of List(Of CreditMemo))

    ''' <summary>
    ''' Producer and consumer for large tables. GetRecordsFromQb runs on its own thread, fetching
    ''' and parsing pages into mCreditMemoParsedQueue, while this loop dequeues each parsed page and
    ''' writes it to the database.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        Dim myObjThread As System.Threading.Thread
        Dim tempGtotalRecord As String = ""
        ' Captures the count from Populate before the fetch thread overwrites gtotalRecord with
        ' the iterator's figures.
        Dim transferCount As Integer = gtotalRecord
        Try
            ' Both queues are recreated on every run, so no pages from an earlier run remain.
            mResponseQueue = New Queue(Of String)
            mCreditMemoParsedQueue = New Queue(Of List(Of CreditMemo))

            mRecordCount = 0

            creditMemoList = New List(Of CreditMemo)()


            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                Call DeleteRecordFromDB(TableNameDB)
                Call DeleteRecordFromDB("creditmemolineret")
                Call DeleteRecordFromDB("creditmemolinegroupret")
            End If

            ' The fetch thread starts before the database connection opens, so fetching from
            ' QuickBooks overlaps the connection setup.
            myObjThread = New System.Threading.Thread(AddressOf Me.GetRecordsFromQb)
            myObjThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditMemo Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            Do


                If gCancel Then
                    ' Abort stops the fetch thread. Its catch block recognises the abort message
                    ' and exits without logging an error.
                    myObjThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If



                ' Once the fetch thread has ended and its last page is taken, the loop ends.
                If Not myObjThread.IsAlive AndAlso mCreditMemoParsedQueue.Count = 0 Then Exit Do
                ' In a Do...Loop While, Continue Do jumps to the Loop While test, so while the
                ' thread is alive this re-polls the queue without sleeping.
                If mCreditMemoParsedQueue.Count = 0 Then
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    myObjThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' One decrement per page. With 2500 records and 1000 per query, transferCount goes
                ' 2500, 1500, 500, -500 across three pages.
                transferCount -= gTask.AmountRecordsPerQuery

                ' Locks on the queue object itself, the same lock the fetch thread uses when
                ' enqueuing.
                SyncLock mCreditMemoParsedQueue
                    creditMemoList = mCreditMemoParsedQueue.Dequeue()
                End SyncLock

                SendResponseToDatabase(creditMemoList)
                creditMemoList = New List(Of CreditMemo)()

            Loop While transferCount > 0 OrElse myObjThread.IsAlive OrElse mCreditMemoParsedQueue.Count > 0

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat CreditMemo  Table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fetch thread body. It opens a QuickBooks iterator, then keeps requesting pages with
    ''' gIteratorID. Each response is traced and parsed into its own list, which is handed to the
    ''' send loop through mCreditMemoParsedQueue.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim creditMemoParsed As New List(Of CreditMemo)()

        Try

            ' True starts the iterator. The first reply supplies gRetCount,
            ' gIteratorRemainingCount and the gIteratorID used for the later pages.
            GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, True)


            mResponseQueue.Enqueue(gResponse)

            ' The total is this page plus what remains. A first page of 1000 with 1500 remaining
            ' gives 2500, and later pages of 1000 and 500 bring mRecordCount up to 2500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            ' Peek and then Dequeue let the trace and the parser see the same response string.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            WalkCreditMemoQueryRs(creditMemoParsed, mResponseQueue.Dequeue())

            SyncLock mCreditMemoParsedQueue
                mCreditMemoParsedQueue.Enqueue(creditMemoParsed)
            End SyncLock

            creditMemoParsed = New List(Of CreditMemo)()

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Cancel only returns here; the send loop is the one that raises CancelEvent.
            If gCancel Then
                Return
            End If

            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If

                ' Holds back further requests, checking every 100 milliseconds while more than ten
                ' responses are queued.
                While mResponseQueue.Count > 10
                    System.Threading.Thread.Sleep(100)
                End While


                GetRecordAndDataStart(TableNameQB, qbTableName.CreditMemo, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                creditMemoParsed = New List(Of CreditMemo)()

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCreditMemoQueryRs(creditMemoParsed, mResponseQueue.Dequeue())

                SyncLock mCreditMemoParsedQueue
                    mCreditMemoParsedQueue.Enqueue(creditMemoParsed)
                End SyncLock

                ' Each page's returned count is added until the running count reaches the
                ' total, or until a page comes back empty.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception

            ' Abort and cancel end the thread quietly. Other errors are logged and recorded, and
            ' the thread ends; the send loop then drains the pages already queued and exits once
            ' the queue is empty.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditMemo  Table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "GetRecordsFromQb", ex.Message)

        End Try

    End Sub

End Class
