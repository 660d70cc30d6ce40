' Copies BuildAssembly records from QuickBooks into the "buildassembly" database table and its
' "componentitemlineret" child table. Populate chooses one of four paths: date-window queries when
' the task sets a day count, paged fetching (threaded or not) when the record count exceeds the
' per-query amount, or else a single request. Each path sends a query, reads the result from
' module-level globals such as gResponse, gStatusCode, gStatusMessage and gRetCount, parses it
' with WalkBuildAssemblyQueryRs into a list, and saves that list with SendResponseToDatabase.
' Because these globals are shared, the order matters: request first, then GetAttributes, then the
' status checks, then parsing. In the threaded path, a worker thread fills
' mBuildAssemblyParsedQueue under a lock while the calling thread takes pages from it and saves
' them.
#Region " Imports "

Option Explicit On


Imports System.Threading
Imports Enumerations


#End Region


Partial Public Class BuildAssemblies

#Region " Member Variables "

    ''' <summary>
    ''' Holds the page currently being saved; every populate path replaces it with a fresh list
    ''' before filling it, so earlier records are never saved twice.
    ''' </summary>
    Public buildAssemblyList As New List(Of BuildAssembly)
    Public buildAssemblyListToUpd As New List(Of BuildAssembly)

#End Region

#Region " Public Constants "

    ''' <summary>
    ''' The QuickBooks name is used for requests, tracing and error records, while TableNameDB is
    ''' used for creating and clearing the database table.
    ''' </summary>
    Public Const TableNameQB As String = "BuildAssembly"
    Public Const TableNameDB As String = "buildassembly"
    Public Const EnumTableName As qbTableName = qbTableName.BuildAssembly
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

#End Region

#Region " Private Member Variables "

    ''' <summary>
    ''' Raw responses from the worker thread; each one is enqueued, traced with Peek and then
    ''' dequeued for parsing, and its count also throttles the worker.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Running total of records the worker has received so far, compared against gtotalRecord to
    ''' decide when paging ends.
    ''' </summary>
    Private mRecordCount As Int32 = 0

    ''' <summary>
    ''' Parsed pages handed from GetRecordsFromQb to PopulateBlockMultiThreat; both sides lock on
    ''' this queue object itself.
    ''' </summary>
    Private mBuildAssemblyParsedQueue As Queue(Of List(Of BuildAssembly)) = New Queue(Of List(Of BuildAssembly))


#End Region


#Region " Events "

    Public Event StatusEvent(ByVal statusMessage As String)

    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Event CancelEvent()

    Public Event ChildTableEvent(ByVal _TableName As String)
    Public Event ChildRecordEvent(ByVal childRecordNumber As Int32, ByVal numberOfChildRecords As Int32)

#End Region


#Region " Populate "

    ''' <summary>
    ''' Returns False on cancel, an empty response, status "-1", no database connection or an
    ''' exception; any other outcome, including QuickBooks finding no matching object, returns True
    ''' so the caller goes on.
    ''' </summary>
    Public Function Populate() As Boolean


        Try

            glog.LogEntry(gInfo, "Populating BuildAssembly Table.", gMyName)
            RaiseEvent StatusEvent("Populating BuildAssembly Table.")

            gRecordSent = 0
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")


            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A configured day count takes priority, so no record count is requested in that mode.
            If (gTask.NumberOfDayInChunk > 0) Then
                Return PopulateBlockDateInChunk()
            End If


            GetRecordCount(TableNameQB, EnumTableName)

            ' A count of "0" skips every query and falls through to the status-message check at
            ' the end.
            If gRetCount = "0" Then

            Else

                ' If the count does not parse, it falls through to a single request. For example,
                ' 2500 records with 1000 per query takes a paged path, while 800 records is read
                ' in one request.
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

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response is treated as a failed request and logged as an error.
                If gResponse = "" Then

                    glog.LogEntry(gError, "BuildAssembly: " + gStatusMessage, gMyName)

                    Return False

                End If

                GetAttributes(TableNameQB)

                ' "-1" is a hard failure and "0" is success; any other code skips saving and ends
                ' at the warning below.
                If gStatusCode = "-1" Then

                    glog.LogEntry(gError, "BuildAssembly: " + gStatusMessage, gMyName)

                    Return False

                End If

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB)

                    WalkBuildAssemblyQueryRs(buildAssemblyList, "")

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    ' In "del" mode the old data is cleared only when gTableHasRecords is false:
                    ' both tables are recreated if they are being built from scratch, otherwise
                    ' their rows are deleted.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "componentitemlineret", gConnectionString)

                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("componentitemlineret", True)

                    End If


                    If (Not OpenDatabaseConnection()) Then

                        glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName)

                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Progress totals are reset to the parsed count, so they match what is
                    ' actually saved.
                    gtotalRecord = buildAssemblyList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(buildAssemblyList)

                    Return True

                End If

            End If
            ' Non-success codes are only logged as warnings here, and the method still returns
            ' True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gWarning, "BuildAssembly is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                Return True
            Else

                glog.LogEntry(gWarning, "Could not populate BuildAssembly Table. " + gStatusMessage, gMyName)
                Return True
            End If


        Catch ex As Exception

            ' The error is recorded with NewError as well as logged, so the failure for this table
            ' stays visible after the run.
            glog.LogEntry(gError, "Error Populating BuildAssembly  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Populating", ex.Message, "")


            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits the task's date range into windows of NumberOfDayInChunk days and sends one query per
    ''' window, saving each window's records before moving to the next.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean

        Try

            gRecordSent = 0
            mRecordCount = 0
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "componentitemlineret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("componentitemlineret", True)

            End If


            ' Unlike Populate, the connection is opened once, before any window is queried.
            If (Not OpenDatabaseConnection()) Then

                glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating BuildAssembly Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim toDate As String
            toDate = ""

            Dim numOfday As Long = gTask.NumberOfDayInChunk

            Dim dateMacro As qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim toDateOriginal As String = gTask.ToDate

            ' Custom and All carry no range of their own, so only other macros go through the date
            ' conversion.
            If dateMacro <> qbReportDateMacro.Custom And dateMacro <> qbReportDateMacro.All Then
                FromDataMacroToDateRange(dateMacro, fromDate, toDateOriginal)
            End If

            Do

                buildAssemblyList = New List(Of BuildAssembly)
                gResponse = ""


                ' Each window ends numOfday days after its start. For example, with 7 days a
                ' window starting on day 1 ends on day 8, and the next one starts on day 9.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, numOfday, Date.Parse(fromDate)).ToString())

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, fromDate, toDate, toDateOriginal)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)


                ' A "-1" status aborts the whole run, even if earlier windows were already saved.
                If gStatusCode = "-1" Then

                    glog.LogEntry(gError, "BuildAssembly: " + gStatusMessage, gMyName)

                    Return False

                End If

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB)

                    WalkBuildAssemblyQueryRs(buildAssemblyList, "")
                    ' The progress total is taken from the running gRowsAdded and gRowsUpdated
                    ' counters, and only when this window returned records.
                    If buildAssemblyList.Count > 0 Then
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If

                    ' A status other than "0" or "-1" skips saving for this window, but the loop
                    ' still moves on to the next one.
                    SendResponseToDatabase(buildAssemblyList)

                End If

                ' The loop ends once a window's end reaches or passes the original end date, so
                ' the final window's computed end can lie beyond that date.
                If CDate(toDate) >= CDate(toDateOriginal) Then
                    Return True
                Else
                    ' The next window starts the day after this one ended, so windows do not
                    ' overlap.
                    fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(toDate)).ToString())
                End If

            Loop While True


        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating Block Date In ChunkBuildAssembly  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer/consumer paging: a worker thread fetches and parses pages into
    ''' mBuildAssemblyParsedQueue while this thread saves them. recordsLeft starts at the record
    ''' count that Populate parsed into gtotalRecord.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' Decreases by AmountRecordsPerQuery for each saved page, whatever the real page size. For
        ' example, 2500 records at 1000 per query gives 1500, 500 and then -500 after three pages.
        Dim recordsLeft As Int32 = gtotalRecord

        Try
            mResponseQueue = New Queue(Of String)
            mBuildAssemblyParsedQueue = New Queue(Of List(Of BuildAssembly))
            mRecordCount = 0
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "componentitemlineret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("componentitemlineret", True)

            End If


            ' The worker starts fetching before the database connection is opened here.
            Dim t As Thread = New Thread(AddressOf GetRecordsFromQb)

            t.Start()

            If (Not OpenDatabaseConnection()) Then

                glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName)

                RaiseEvent CancelEvent()
                Return False
            End If

            While True

                If gCancel = True Then
                    ' On cancel the worker is aborted; its catch block recognises the abort
                    ' message and returns quietly.
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Once the worker thread has ended and its last page is taken, the loop ends.
                If Not t.IsAlive AndAlso mBuildAssemblyParsedQueue.Count = 0 Then Exit While

                If Not mBuildAssemblyParsedQueue.Count = 0 Then

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel = True Then
                        t.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The page count is decremented before the page is dequeued and saved.
                    recordsLeft = recordsLeft - gTask.AmountRecordsPerQuery
                    ' The worker enqueues from its own thread, so dequeuing must share its lock.
                    SyncLock mBuildAssemblyParsedQueue
                        buildAssemblyList = mBuildAssemblyParsedQueue.Dequeue()
                    End SyncLock

                    SendResponseToDatabase(buildAssemblyList)
                    buildAssemblyList = New List(Of BuildAssembly)

                    ' This exit needs the estimated record count to be used up, the worker to have
                    ' finished and the queue to be empty.
                    If recordsLeft <= 0 AndAlso Not t.IsAlive AndAlso mBuildAssemblyParsedQueue.Count = 0 Then

                        Exit While
                    End If
                End If

            End While

            Return True

        Catch ex As Exception

            glog.LogEntry(gError, "Populate Block MultiThreat BuildAssembly  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)


            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. The first call starts the QuickBooks iterator, and later calls
    ''' continue it with gIteratorID until the running count reaches the total.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim parsedBuildAssemblyList As List(Of BuildAssembly) = New List(Of BuildAssembly)

        Try


            GetRecordAndDataStart(TableNameQB, EnumTableName, True)

            mResponseQueue.Enqueue(gResponse)

            ' The total is this page's count plus the iterator's remaining count. For example,
            ' 1000 returned with 1500 remaining gives 2500, and mRecordCount starts at 1000.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            mRecordCount = Int32.Parse(gRetCount)
            ' Peek lets the raw response be traced before Dequeue hands it to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkBuildAssemblyQueryRs(parsedBuildAssemblyList, mResponseQueue.Dequeue)

            SyncLock mBuildAssemblyParsedQueue
                mBuildAssemblyParsedQueue.Enqueue(parsedBuildAssemblyList)
            End SyncLock
            parsedBuildAssemblyList = New List(Of BuildAssembly)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then

                Return
            End If


            ' Stops once the running count of returned records reaches the total from the first
            ' response, or a page comes back empty.
            While (mRecordCount < gtotalRecord)


                If gCancel = True Then

                    Return
                End If

                ' Waits in 100 ms steps while more than ten raw responses are pending.
                While (mResponseQueue.Count > 10)
                    Thread.Sleep(100)
                End While

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                parsedBuildAssemblyList = New List(Of BuildAssembly)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkBuildAssemblyQueryRs(parsedBuildAssemblyList, mResponseQueue.Dequeue)
                SyncLock mBuildAssemblyParsedQueue
                    mBuildAssemblyParsedQueue.Enqueue(parsedBuildAssemblyList)
                End SyncLock
                ' Adds this page's count to the running total; a page that returns zero records
                ' ends paging even if the total has not been reached.
                mRecordCount += Int32.Parse(gRetCount)
                If Int32.Parse(gRetCount) = 0 Then Exit While
            End While


        Catch ex As Exception
            ' An abort or a cancel ends the worker quietly; every other error is logged and
            ' recorded with NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then

                Return

            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb BuildAssembly  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)

        End Try
    End Sub


#End Region


End Class
