' Loads QuickBooks Estimate records into the estimate, estimatelineret and estimatelinegroupret
' database tables. Populate is the entry point and picks one path: date windows when
' NumberOfDayInChunk is set, a threaded paged load or PopulateBlock when the record count exceeds
' AmountRecordsPerQuery, or else one request. Every path shares global state (gResponse,
' gStatusCode, gRetCount, gtotalRecord, gCancel), parses responses with WalkEstimateQueryRs and
' hands each list to SendResponseToDatabase. In "del" mode with an empty target, each path
' rebuilds or clears the three tables before opening the database connection. In the threaded
' path, GetRecordsFromQb runs on a worker thread and passes parsed pages through
' mEstimateParsedQueue to the saving loop.
Imports System.DateTime
Imports System.Threading

Partial Public Class Estimates
    ''' <summary>
    ''' Holds the parsed records of the current request or page; every populate path replaces it
    ''' with a new list before filling it.
    ''' </summary>
    Public estimateList As New List(Of Estimate)
    Public estimateListToUpd As New List(Of Estimate)

    ''' <summary>
    ''' TableNameQB is the name given to the QuickBooks request and trace helpers, while TableNameDB
    ''' is the main database table that is prepared and written together with its two child tables.
    ''' </summary>
    Public Const TableNameQB As String = "Estimate"
    Public Const TableNameDB As String = "estimate"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Estimate
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records fetched by the worker thread, compared with gtotalRecord to decide
    ''' when paging stops.
    ''' </summary>
    Private mRecordCount As Integer = 0

    ' thread data management class
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Carries parsed pages from the worker thread to the saving loop; both Enqueue and Dequeue run
    ''' inside SyncLock on this queue.
    ''' </summary>
    Private mEstimateParsedQueue As New Queue(Of List(Of Estimate))

#Region "events "
    Public Shadows Event StatusEvent As StatusEventEventHandler             'status messages raised to the rest of the code
    Public Shadows Event RecordEvent As RecordEventEventHandler             'Record-processing messages raised to the rest of the code
    Public Shadows Event CancelEvent As CancelEventEventHandler             'User cancel
    Public Shadows Event ChildTableEvent As ChildTableEventEventHandler     'Trigger the Child data(Line, Line Group)
    Public Shadows Event ChildRecordEvent As ChildRecordEventEventHandler   'Record-processing messages raised to the rest of the code
#End Region

    ''' <summary>
    ''' Returns False on cancel, on a QuickBooks error, on a missing database connection or on an
    ''' exception, and True when records were saved or QuickBooks reported nothing to load.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Estimate Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Estimate Table.")
            gRecordSent = 0
            estimateList = New List(Of Estimate)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Chunk mode is checked first, so the record count query is skipped entirely in that
            ' mode.
            If gTask.NumberOfDayInChunk > 0 Then

                Return PopulateBlockDateInChunk()


            End If

            GetRecordCount(TableNameQB, EnumTableName)

            ' A count of "0" jumps to EarlyExit, which logs a warning and still returns True.
            If gRetCount = "0" Then
                GoTo EarlyExit 'do not abort on this error
            Else
                ' For example, gRetCount "2500" with AmountRecordsPerQuery 1000 goes to a paged
                ' path, and "800" falls through to the single request below; an unparsable count
                ' also falls through.
                Dim success As Boolean = Integer.TryParse(gRetCount, gtotalRecord)
                If success Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading = True Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()

                        End If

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


            ' An empty response means the request itself failed, so there is nothing to parse.
            If gResponse = "" Then
                glog.LogEntry(gError, "Estimate: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            ' Status "-1" is a hard error and "0" is success; any other status skips saving and
            ' ends at EarlyExit with a warning.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Estimate: " & gStatusMessage, gMyName, False)
                Return False
            ElseIf gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")

                WalkEstimateQueryRs(estimateList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                '--------------------------------------------------------------------------------
                If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                    ' Runs only in "del" mode when the target has no records: the three tables are
                    ' recreated from scratch here, or in the branch below their rows are deleted
                    ' instead.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelineret", gConnectionString)
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelinegroupret", gConnectionString)
                ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                    DeleteRecordFromDB(TableNameDB, True)
                    DeleteRecordFromDB("estimatelineret", True)
                    DeleteRecordFromDB("estimatelinegroupret", True)

                End If

                ' The connection is opened only after the tables are prepared and before any
                ' records are sent.
                If Not OpenDatabaseConnection() Then
                    glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress is reset to the parsed list size so the database side counts against
                ' this single response.
                gtotalRecord = estimateList.Count
                gRecordSent = 0
                SendResponseToDatabase(estimateList)

                Return True
            End If


EarlyExit:
            ' This exact QuickBooks message is treated as an empty or unsupported table. Both
            ' endings return True so a missing Estimate table does not fail the run.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate Estimate Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As System.Exception
            glog.LogEntry(gError, "Error Populating Estimate " & " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits the task's date range into windows of NumberOfDayInChunk days, then queries, parses
    ''' and saves each window in turn over one database connection.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            estimateList = New List(Of Estimate)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            '-------------------------------------------------------------------------------------
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("estimatelineret", True)
                DeleteRecordFromDB("estimatelinegroupret", True)

            End If

            '---------------------------------------------------------------------------------
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Estimate Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If


            Dim toDate As String = ""

            Dim chunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro
            Dim GlobalstartDate As String = gTask.FromDate
            Dim EndDate As String = gTask.ToDate

            ' The Custom and All macros keep FromDate and ToDate as given. Any other macro
            ' replaces both with the range it stands for.
            If DateMacro <> Enumerations.qbReportDateMacro.Custom And DateMacro <> Enumerations.qbReportDateMacro.All Then

                '---------------------

                FromDataMacroToDateRange(DateMacro, GlobalstartDate, EndDate)

                '--------------------


            End If

            Do While True


                estimateList = New List(Of Estimate)
                gResponse = ""

                ' The window end is chunk days after its start. For example, with chunk 7 and a
                ' start on day 1, the window ends on day 8.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, chunk, Parse(GlobalstartDate)).ToString)


                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' EndDate is passed with the window bounds so the request helper can limit the
                ' last window.
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, GlobalstartDate, toDate, EndDate)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' A status other than "0" or "-1" skips saving for this window, and the loop moves
                ' on to the next one.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Estimate: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    WalkEstimateQueryRs(estimateList, "", False, False)

                    If estimateList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If

                    ' Called even when the window returned no records.
                    SendResponseToDatabase(estimateList)

                End If

                ' The loop stops once a window end reaches or passes EndDate. The last window's
                ' query stops at EndDate.
                If Parse(toDate) < Parse(EndDate) Then
                    ' The next window starts the day after the previous end, so windows do not
                    ' overlap. With chunk 7, day 1 to day 8 is followed by day 9 to day 16.
                    GlobalstartDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Parse(toDate)).ToString)
                Else
                    Return True
                End If


            Loop

            Return True

        Catch ex As System.Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk" & "Estimate " & " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer and consumer load: a worker thread fetches and parses pages while this thread saves
    ''' them as they arrive.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        Dim saveIndicator As String = ""
        ' Local copy of the count, lowered by one page size per saved page. For example, 2500 with
        ' 1000 per page gives 1500, then 500, then -500.
        Dim mtotalRecord As Integer = gtotalRecord
        Try
            ' Both queues are recreated so no page from an earlier run is saved again.
            mResponseQueue = New Queue(Of String)
            mEstimateParsedQueue = New Queue(Of List(Of Estimate))
            mRecordCount = 0
            estimateList = New List(Of Estimate)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '-------------------------------------------------------------------------------------
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("estimatelineret", True)
                DeleteRecordFromDB("estimatelinegroupret", True)

            End If

            '----- Start the gathering thread-----
            Dim workThread As New Thread(AddressOf GetRecordsFromQb)
            ' The worker starts before the database connection is opened, so fetching from
            ' QuickBooks overlaps with connecting.
            workThread.Start()
            '----- DO the saving on a another thread----------------
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop keeps running while pages may still come: records remain by the local
            ' count, the worker is alive, or parsed pages are waiting.
            While mtotalRecord > 0 OrElse workThread.IsAlive OrElse mEstimateParsedQueue.Count > 0

                If gCancel Then
                    workThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Polls the queue until the worker has parsed a page. Once the worker has ended
                ' and its last page is taken, the loop ends.
                If Not workThread.IsAlive AndAlso mEstimateParsedQueue.Count = 0 Then Exit While
                If mEstimateParsedQueue.Count = 0 Then Continue While


                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    workThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Only this local counter changes here; gtotalRecord is left to the worker.
                mtotalRecord -= gTask.AmountRecordsPerQuery
                SyncLock mEstimateParsedQueue
                    ' Dequeued under the same lock the worker uses to enqueue, because both
                    ' threads touch the queue at once.
                    estimateList = mEstimateParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(estimateList)
                estimateList = New List(Of Estimate)

            End While

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Estimate " & " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")

            ' Saves trace data for the failed table after the error is recorded.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Runs on the worker thread. The first call to GetRecordAndDataStart starts the QuickBooks
    ''' iterator, and later calls continue it by gIteratorID until the returned counts reach the
    ''' total.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim data As New List(Of Estimate)

        Try


            '-----Populating the first page
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")


            mResponseQueue.Enqueue(gResponse)
            ' The total is this page plus what the iterator reports as remaining. For example,
            ' 1000 returned and 1500 remaining gives 2500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek before Dequeue lets the trace record the same response that is then parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            WalkEstimateQueryRs(data, mResponseQueue.Dequeue, False, False)
            SyncLock mEstimateParsedQueue
                mEstimateParsedQueue.Enqueue(data)
            End SyncLock
            data = New List(Of Estimate)


            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Return

            While mRecordCount < gtotalRecord
                If gCancel Then Return
                ' Waits while more than 10 raw responses are queued, checking every 100 ms.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                data = New List(Of Estimate)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkEstimateQueryRs(data, mResponseQueue.Dequeue, False, False)
                SyncLock mEstimateParsedQueue
                    mEstimateParsedQueue.Enqueue(data)
                End SyncLock

                mRecordCount += Integer.Parse(gRetCount)
                ' A page with zero records ends paging even when mRecordCount is still below
                ' gtotalRecord.
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception
            ' Abort and cancel exceptions end the thread quietly; other errors are logged and
            ' recorded, and the thread ends so the saving loop sees it dead and finishes.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb " & "Estimate " & " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            Return

        End Try
    End Sub


End Class
