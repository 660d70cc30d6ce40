' Moves vehicle mileage transactions between QuickBooks and a relational database. Populate and
' RefreshFromQB send a query, WalkVehicleMileageQueryRs turns the XML reply into VehicleMileage
' objects, and SendResponseToDatabase upserts them by TxnID into Access, SQL Server or Azure,
' MySQL, or Oracle. Populate picks one of four read paths from the task settings: date windows, a
' single request, paging on one thread, or paging with a worker thread that hands parsed pages
' over a locked queue. UpdateQB goes the other way, reading rows marked add, delete or refresh and
' sending one request per row before writing the outcome back. Results pass between calls through
' shared g-prefixed variables declared outside this class, such as gResponse, gStatusCode,
' gRetCount and gCancel, so the order of calls decides what each step reads.
Imports SDKCore10.Module_SDKCore
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client


Public Class VehicleMileages
    ''' <summary>
    ''' Working list for the read paths. Every path points it at a new list, or at a freshly
    ''' dequeued page, before use, so after a run it holds only the last batch written, not
    ''' everything read. RefreshRecords and AddRecords also reuse it for the single record they
    ''' write back.
    ''' </summary>
    Public vehicleMileageList As New List(Of VehicleMileage) 'Contains the info sent from QB.
    ''' <summary>
    ''' Rebuilt at the start of every UpdateQB call and filled with the rows to refresh, then to
    ''' add, then to delete, in that order. Each entry carries the Operation value that UpdateQB
    ''' dispatches on.
    ''' </summary>
    Public vehicleMileageListToUpd As New List(Of VehicleMileage) 'Contains the info to be sent to QB for this object.

    'This is used for the new threading.
    Public Const TableNameQB As String = "VehicleMileage"
    ''' <summary>
    ''' CreateTable, DeleteRecordFromDB, DeleteTxnRecordFromDB, SetOperationFieldTxnID and the row
    ''' readers in UpdateQB get this constant, while the SQL in the writers spells vehiclemileage
    ''' literally, so renaming the table means changing both places.
    ''' </summary>
    Public Const TableNameDB As String = "vehiclemileage"

    'This is used for the new threading.
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.VehicleMileage

    'These are for SDKCollections
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' False matches UpdateQB, whose loop acts only on the operations delete, add and refresh; this
    ''' class sends no modify request for an existing transaction.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records received, compared with gtotalRecord by PopulateBlock and
    ''' GetRecordsFromQb to decide whether another page is needed. The populate paths reset it to 0
    ''' before they start.
    ''' </summary>
    Private mRecordCount As Integer = 0

#Region "Events"
    ''' <summary>
    ''' Raised with a short progress message before each stage. Handlers run on whichever thread
    ''' raises it, which for GetRecordsFromQb is the worker thread rather than the caller's thread.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' The writers raise it after each record with rows added plus updated against gtotalRecord;
    ''' AddRecords and DeleteRecords raise it with their own counters against the add and delete
    ''' totals that UpdateQB reads from the table list.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when a step finds gCancel set or when OpenDatabaseConnection fails. The worker thread
    ''' never raises it; it just returns and leaves the signal to the main loop.
    ''' </summary>
    Public Event CancelEvent()
#End Region

    'Variables to support the multi thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hand-off between GetRecordsFromQb, which fetches and parses pages on the worker thread, and
    ''' PopulateBlockMultiThreat, which writes them. Both Enqueue and Dequeue happen inside SyncLock
    ''' on this queue object; mResponseQueue above holds the raw XML only on the worker side,
    ''' between receiving a page and parsing it.
    ''' </summary>
    Private mVehicleMileageParsedQueue As New Queue(Of List(Of VehicleMileage))

#Region "Populate the DB"
    ''' <summary>
    ''' Entry point for a full load. It returns True when the table was filled, and also when
    ''' QuickBooks reported nothing to fill or an unexpected status; it returns False on cancel, an
    ''' empty reply, a status of "-1", a failed connection or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating VehicleMileage Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating VehicleMileage Table.") ' Event
            gRecordSent = 0
            vehicleMileageList = New List(Of VehicleMileage)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.") ' Event

            ' Cancel is checked between stages. At this point nothing has been sent or written, so
            ' a cancel leaves the database exactly as it was.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A positive chunk size takes precedence over everything else: the date-window path is
            ' chosen before the record count is even asked for, so AmountRecordsPerQuery and
            ' gPopulateMultiThreading play no part in it.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            End If

            ' Leaves the count as text in gRetCount. A count of "0" skips every query below and
            ' falls straight to the status-message check near the end of the method.
            Call GetRecordCount(TableNameQB, Enumerations.qbTableName.VehicleMileage)

            'Getting ready to start populating into the database table.
            If gRetCount <> "0" Then
                ' Paging is chosen only when the count parses and exceeds AmountRecordsPerQuery.
                ' With 1000 records per query, a count of 2500 goes to a paging path, while 800,
                ' or a count that fails to parse, falls through to the single request below.
                ' TryParse also stores the parsed count in gtotalRecord, which the paging paths
                ' start from.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between fetching on a worker thread
                        ' while this thread writes (PopulateBlockMultiThreat) and fetching and
                        ' writing in turns on this thread (PopulateBlock). Either way, this method
                        ' returns whatever the chosen path returns.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks") ' Event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' One request for every record at once. The reply lands in gResponse; an empty
                ' gResponse is taken as a failed request and logged with gStatusMessage before any
                ' table is touched.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.VehicleMileage)
                RaiseEvent StatusEvent("QuickBooks Queried") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' The checks that follow read gStatusCode and gStatusMessage after this call, and
                ' WalkVehicleMileageQueryRs tests gStatusCode again, so it must run before
                ' parsing.
                Call GetAttributes(TableNameQB)


                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then 'NO problem
                    TracePopulateSave(TableNameQB, "")
                    WalkVehicleMileageQueryRs(vehicleMileageList)
                    RaiseEvent StatusEvent("Sending records to database") ' Event

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The table is prepared only after a successful query, so a failed or
                    ' cancelled request leaves existing rows alone. With gAppendData "del" and
                    ' gTableHasRecords False, the table is recreated when gCreateTablesFromScratch
                    ' is set and emptied otherwise; any other combination keeps existing rows and
                    ' relies on the upsert in the writers.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    Else
                        If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If
                    End If

                    ' Opened after table preparation and before writing; the writers bind their
                    ' commands to the connection objects and run them at once, so they need it
                    ' open.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total used for progress is reset to the number of records actually
                    ' parsed, so RecordEvent measures against what is written rather than the
                    ' count QuickBooks gave earlier.
                    gtotalRecord = vehicleMileageList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(vehicleMileageList)
                    Return True
                End If
            End If

            ' Reached when the count was "0", or when the status was neither "0" nor "-1". Both
            ' branches end in True, so an empty or unsupported table is not a failure of the run;
            ' only the log text differs.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "VehicleMileage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate VehicleMileage Table. " & gStatusMessage, gMyName, False)
            End If

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating VehicleMileage  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function
    'Block passing parameters 
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            ' Walks the task's date range in windows of NumberOfDayInChunk days, sending one
            ' date-filtered query per window over one open connection. Unlike Populate, the table
            ' is prepared and the connection opened before any query, so the table is cleared or
            ' recreated even if every window later fails.
            gRecordSent = 0
            mRecordCount = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Same preparation rule as Populate, done once for the whole range rather than per
            ' window.
            If (gAppendData = "del" And gCreateTablesFromScratch And (gTableHasRecords = False)) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName, False)
                ' Of the populate paths, only this one records a missing connection with NewError
                ' as well as logging it.
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating VehicleMileage Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim DateTo As String = ""
            Dim nOfDayInChunk As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro
            Dim DateFrom As String = gTask.FromDate
            ' All and Custom keep FromDate as given, and other macros are resolved to a
            ' range here. The loop calls Date.Parse on DateFrom and gTask.ToDate, so both must
            ' hold parseable dates by this point.
            If DateMacro <> Enumerations.qbReportDateMacro.All And DateMacro <> Enumerations.qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, DateFrom, gTask.ToDate)
            End If
            While (1)
                ' A new list per window, so a window never writes records parsed for an earlier
                ' one.
                vehicleMileageList = New List(Of VehicleMileage)
                ' Cleared before each request, so the previous window's XML is not left in
                ' gResponse for this window's parse.
                gResponse = ""
                ' Each window ends NumberOfDayInChunk days after it starts, and both ends are
                ' included. With 30-day chunks, a window starting on day 1 ends on day 31 and the
                ' next one starts on day 32, so consecutive windows neither overlap nor leave a
                ' gap.
                DateTo = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, nOfDayInChunk, Date.Parse(DateFrom)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks") ' Event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The window's two bounds and the overall end date are passed together; the reply
                ' is then read from gResponse by GetAttributes and the walk.
                SendRequestToQB_CustomDateRange(TableNameQB, Enumerations.qbTableName.VehicleMileage, DateFrom, DateTo, gTask.ToDate)
                RaiseEvent StatusEvent("QuickBooks Queried") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call GetAttributes(TableNameQB)

                ' A status of "-1" abandons the remaining windows and returns False; windows
                ' already written stay in the table.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Any status other than "0" and "-1" skips the write for this window but still
                ' advances to the next window below.
                If gStatusCode = "0" Then 'NO problem
                    TracePopulateSave(TableNameQB, "")
                    WalkVehicleMileageQueryRs(vehicleMileageList)

                    If vehicleMileageList.Count > 0 Then
                        ' Set only when the window returned records, and before it is written, so
                        ' it holds the rows added and updated so far; the writers report progress
                        ' against it.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(vehicleMileageList)
                End If

                ' The loop stops once a window's end is on or after gTask.ToDate, so the last
                ' window may end after ToDate. Otherwise the next window starts the day after this
                ' one ended.
                If Date.Parse(DateTo) < Date.Parse(gTask.ToDate) Then
                    DateFrom = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(DateTo)).ToString)
                Else
                    Exit While
                End If
            End While

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkVehicleMileage  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Threaded paging: GetRecordsFromQb fetches and parses pages on a second thread while this
    ''' thread writes them to the database. The run ends after as many pages as the record count
    ''' needs at AmountRecordsPerQuery each, once the worker has ended with nothing left queued.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim DateTo As String = ""
        ' Starts as the record count from GetRecordCount and drops by AmountRecordsPerQuery for
        ' each page written. With 2500 records at 1000 per page it reads 1500, 500, then -500, and
        ' only after the third page can the check at the bottom of the loop end the run.
        Dim remainingRecordCount As Integer = gtotalRecord
        Try
            ' Both queues are recreated, so pages left over from an earlier run cannot be written
            ' in this one.
            mResponseQueue = New Queue(Of String)
            mVehicleMileageParsedQueue = New Queue(Of List(Of VehicleMileage))
            mRecordCount = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If (gAppendData = "del" And gCreateTablesFromScratch And (gTableHasRecords = False)) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            ' The worker starts before the connection is opened, so the first QuickBooks request
            ' overlaps the connection setup. If the connection then fails, this method returns
            ' False without waiting for the worker.
            Dim oThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            oThread.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If


            While True

                If gCancel Then
                    ' Abort raises a ThreadAbortException in the worker; its catch sees the abort
                    ' message or gCancel and returns without recording an error.
                    oThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' This spins until the worker has queued a page. Once the worker has ended and
                ' its last page is taken, the loop ends.
                If Not oThread.IsAlive AndAlso mVehicleMileageParsedQueue.Count = 0 Then Exit While
                If mVehicleMileageParsedQueue.Count = 0 Then Continue While 'provisional

                RaiseEvent StatusEvent("Sending records to database") ' Event


                If gCancel Then
                    oThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Decremented before the page is taken, assuming every page holds a full
                ' AmountRecordsPerQuery, so a short last page is counted as full.
                remainingRecordCount = remainingRecordCount - gTask.AmountRecordsPerQuery

                ' Dequeue under the same lock the worker uses for Enqueue; the write that follows
                ' runs outside the lock, so the worker can keep queuing pages while this one is
                ' written.
                SyncLock mVehicleMileageParsedQueue
                    vehicleMileageList = mVehicleMileageParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(vehicleMileageList)
                vehicleMileageList = New List(Of VehicleMileage)

                ' Ends the run after a page only when the count is used up, the worker has ended
                ' and nothing is queued. If the worker stops before the count is used up, the
                ' check at the top of the loop ends the run instead once the queue is drained.
                If remainingRecordCount <= 0 AndAlso Not oThread.IsAlive AndAlso mVehicleMileageParsedQueue.Count = 0 Then Exit While
            End While

            ' True is returned even when the worker failed partway, because the worker logs and
            ' records its own errors; the pages it queued before failing are still written.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat VehicleMileage  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Worker-thread body started by PopulateBlockMultiThreat. It opens a QuickBooks iterator for
    ''' the first page, then asks for further pages by gIteratorID, parsing each page into its own
    ''' list and queuing it for the main thread. It returns nothing, and the main thread learns it
    ''' has finished only through IsAlive.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        ' Reused for each page: once a list is queued, the variable is pointed at a new one, so
        ' this thread never touches a list the main thread may be writing.
        Dim vehicleMileageObject As New List(Of VehicleMileage)

        Try

            ' True with no iterator ID starts the iterator. The lines after read gResponse,
            ' gRetCount, gIteratorRemainingCount and gIteratorID, which this call leaves set.
            Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VehicleMileage, True, "")
            mResponseQueue.Enqueue(gResponse)
            '+ we need this for the loop below
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' The total is the first page plus what the iterator still holds. A first page of 1000
            ' with 1500 remaining gives 2500, and mRecordCount starts at 1000, so the loop needs
            ' further pages that add up to 1500.
            mRecordCount = Integer.Parse(gRetCount)

            ' Peek leaves the response queued for the trace and Dequeue then removes it for
            ' parsing, so each response is traced and parsed once.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkVehicleMileageQueryRs(vehicleMileageObject, mResponseQueue.Dequeue)
            SyncLock mVehicleMileageParsedQueue
                mVehicleMileageParsedQueue.Enqueue(vehicleMileageObject)
            End SyncLock

            vehicleMileageObject = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("QuickBooks Queried") ' Event
            If gCancel Then
                Return
            End If

            ' The loop ends when the summed gRetCount of all pages reaches gtotalRecord, or when a
            ' page comes back empty. A cancel returns without queuing more.
            While mRecordCount < gtotalRecord
                ' Cancel is checked before each further page. The worker returns without raising
                ' CancelEvent; the main loop raises it when it sees gCancel.
                If gCancel Then
                    Return
                End If

                'avoid Runtime erros  we have to check this first: 
                '1 - Just in case someone choose a big query lets say 3000 or more  
                'VehicleMileage record, against a quickbook with 10000 or more records  // provisional could lead to a massive memory consumption

                While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                ' False with gIteratorID continues the iterator opened above; gRetCount then holds
                ' the size of this page.
                Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VehicleMileage, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                vehicleMileageObject = New List(Of VehicleMileage)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkVehicleMileageQueryRs(vehicleMileageObject, mResponseQueue.Dequeue)
                SyncLock mVehicleMileageParsedQueue
                    mVehicleMileageParsedQueue.Enqueue(vehicleMileageObject)
                End SyncLock
                ' Summed after the page is queued. An empty page adds nothing and ends the loop,
                ' so a remaining count that never arrives cannot keep the worker asking forever.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception

            ' An abort from the main thread or a cancel ends the worker quietly. Any other error
            ' is logged and recorded, and the main loop then finds the worker dead and writes only
            ' what was already queued.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb VehicleMileage  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")

        End Try
    End Sub
    ''' <summary>
    ''' Paging on one thread: each page is fetched, parsed and written before the next is requested,
    ''' so one page at a time is held in memory. The first page is fetched before the table is
    ''' prepared, and the total is then worked out from that page and the iterator's remaining
    ''' count.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'the below call will get the first set of records that matches the query options.
            Call GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VehicleMileage, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' No status check is made on the first page. WalkVehicleMileageQueryRs adds nothing on
            ' a negative gStatusCode and logs a parse error itself, so in those cases the first
            ' write has nothing to write.
            WalkVehicleMileageQueryRs(vehicleMileageList)

            RaiseEvent StatusEvent("Sending records to database") ' Event

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Prepared only after the first page arrives, so an exception from the first request
            ' returns False through the catch with the table as it was.
            If (gAppendData = "del" And gCreateTablesFromScratch And (gTableHasRecords = False)) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first page is written while gtotalRecord still holds the count from
            ' GetRecordCount; the next line replaces it with the iterator's figures.
            SendResponseToDatabase(vehicleMileageList)
            ' With a first page of 1000 and 1500 remaining, gtotalRecord becomes 2500 and
            ' mRecordCount 1000 after the next step, so the loop asks for pages until 2500 records
            ' have been counted.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'This is the critical line.  If it isnt set, the loop doesnt trigger.
            mRecordCount += Integer.Parse(gRetCount)

            ' The trace gets the running count after each page, starting with the first.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord
                ' A fresh list per page, so no record is written twice.
                vehicleMileageList = New List(Of VehicleMileage)
                RaiseEvent StatusEvent("Querying QuickBooks") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.VehicleMileage, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The page is counted before it is parsed. A page whose parse fails still counts
                ' toward gtotalRecord, so the loop can still end. An empty page ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While


                WalkVehicleMileageQueryRs(vehicleMileageList)


                RaiseEvent StatusEvent("Sending records to database") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(vehicleMileageList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            ' Reached when the count is met or an empty page arrives; a cancel or an exception
            ' returns False earlier.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block VehicleMileage  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "Refresh the DB from QuickBooks."
    ''' <summary>
    ''' Fetches only the records the refresh request returns for this table and upserts them. It
    ''' returns False both on failure and when nothing matched; only the log entry, info against
    ''' error, tells the two apart.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing VehicleMileage Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing VehicleMileage Table.") ' Event
            gRecordSent = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '_____Here we need to handle the deleted transactions that are sent by QB and delete or flag them in the database.
            If gHandlesDeletedTxnFromQB = True Then HandlesDeletedTxnFromQB()

            ' Deleted transactions are handled before this request. HandlesDeletedTxnFromQB
            ' catches its own errors, so the refresh still runs when that step fails.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.VehicleMileage)
            RaiseEvent StatusEvent("QuickBooks Queried") ' Event

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName, False)
                Return False
            End If

            Call GetAttributes(TableNameQB)


            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then 'NO problem
                TraceRefreshSave(TableNameQB)
                WalkVehicleMileageQueryRs(vehicleMileageList)
                RaiseEvent StatusEvent("Sending records to database") ' Event

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' No table preparation and no OpenDatabaseConnection happen on this path; the
                ' writer runs against the connection objects as they are, so they must already be
                ' open.
                gtotalRecord = vehicleMileageList.Count
                gRecordSent = 0

                SendResponseToDatabase(vehicleMileageList)
                Return True
            Else
                ' Two message forms mean that nothing matched, with and without the table prefix;
                ' both are logged as info and still return False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "VehicleMileage table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                Else
                    If gStatusMessage = "VehicleMileage table. A query request did not find a matching object in QuickBooks" Then
                        glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                        Return False
                    Else
                        glog.LogEntry(gError, "Error Refreshing VehicleMileage table. " & gStatusMessage, gMyName, False)
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing VehicleMileage table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "Here we need to handle the deleted transactions that are sent by QB and delete or flag them in the database."
    ''' <summary>
    ''' Asks QuickBooks for deleted transactions of this type. Then, under two independent flags, it
    ''' deletes each TxnID from this table and from the transaction table, stores each deletion as a
    ''' record in the database, or both. A status other than "0" does nothing, and every error is
    ''' logged without stopping the refresh that called it.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.VehicleMileage)
            ' The TxnDeleted variant of GetAttributes is used because the reply has a different
            ' shape from a VehicleMileage query; gStatusCode is tested right after it.
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                ' Fills gTxnDeletedRetList, which both loops below iterate.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim isTxnFromTxnDeleted As Boolean = True
                    For Each txnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        ' Both tables are cleared by TxnID with isTxnFromTxnDeleted True; the log
                        ' entry after them runs only if the flag is still True once both calls
                        ' return.
                        DeleteTxnRecordFromDB(TableNameDB, txnDeletedRet.TxnID, isTxnFromTxnDeleted)
                        DeleteTxnRecordFromDB("transaction", txnDeletedRet.TxnID, isTxnFromTxnDeleted)
                        If isTxnFromTxnDeleted Then glog.LogEntry(gInfo, txnDeletedRet.PrintData, "TxnDeleted", False)
                    Next
                End If
                ' Checked separately from the delete flag, so with both set each deletion is
                ' removed from the tables and also sent to the database as a record.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each txnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(txnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB VehicleMileage table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub
#End Region

#Region "Update functions."
    ''' <summary>
    ''' Pushes database changes to QuickBooks one row at a time. Rows to refresh, then to add, then
    ''' to delete are read into vehicleMileageListToUpd, and each is dispatched by its Operation
    ''' value. Per-row failures are logged and skipped, so True comes back even when rows failed;
    ''' False means a cancel or an error outside the loop.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. VehicleMileage table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. VehicleMileage table.") ' Event
            gRecordSent = 0
            ' Init the XMl request lists
            Dim requestID As Integer = 1
            ' Each handled row appends a pair of TxnID and XML to the request and response lists,
            ' which start empty here for this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            vehicleMileageListToUpd = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying database...") ' Event

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '----------------------------------------------------------------------------------------------
            ' CREATING THE LISTS OF ALL THE RECORDS THAT WE NEED TO CREATE, DELETE OR REFRESH
            ' Creating the list of records to Refresh
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A Nothing reader means there are no rows of that kind. Each reader is closed before
            ' the shared dataReaderObject is assigned the next query.
            If dataReaderObject IsNot Nothing Then
                ' All three readers feed one list, so every refresh runs before any add and every
                ' add before any delete, each group in the order its reader returns rows.
                While (dataReaderObject.Read())
                    Dim tempVehicleMileage As New VehicleMileage
                    tempVehicleMileage.SetDataFromDB(dataReaderObject)
                    vehicleMileageListToUpd.Add(tempVehicleMileage)
                End While
                dataReaderObject.Close()
            End If

            '-------------------------------------------------------------------------------
            ' Creating the list of records to Add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempVehicleMileage As New VehicleMileage
                    tempVehicleMileage.SetDataFromDB(dataReaderObject)
                    vehicleMileageListToUpd.Add(tempVehicleMileage)
                End While
                dataReaderObject.Close()
            End If

            '-------------------------------------------------------------------------------
            ' Creating the list of records to Delete
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempVehicleMileage As New VehicleMileage
                    tempVehicleMileage.SetDataFromDB(dataReaderObject)
                    vehicleMileageListToUpd.Add(tempVehicleMileage)
                End While
                dataReaderObject.Close()
            End If

            '-------------------------------------------------------------------------------
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '_____________________________________________________________________________________________________________________

            ' Initializing the few global variables that stores the number of operations
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' The totals come from the table entry named by gCurrentTableNameDB, not TableNameDB,
            ' so the caller must have set it to this table. AddRecords and DeleteRecords report
            ' progress against them.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            '-------------------------------------------------------------------------------

            ' For each records in the list that was created above, will perform either delete, refresh or add operations.
            For Each tempVehicleMileage As VehicleMileage In vehicleMileageListToUpd
                Try
                    ' Set per row before dispatch: RefreshRecords queries by gIDKEYUpdating and
                    ' copies gUserData onto the refreshed record, and every error for the row is
                    ' recorded under gIDKEYUpdating.
                    gIDKEYUpdating = tempVehicleMileage.TxnID
                    gUserData = tempVehicleMileage.UserData
                    ' Operation is matched exactly against lowercase delete, add and refresh; any
                    ' other value does nothing but still uses up a request ID.
                    If tempVehicleMileage.Operation = "delete" Then DeleteRecords(tempVehicleMileage)
                    If tempVehicleMileage.Operation = "add" Then AddRecords(tempVehicleMileage, requestID)
                    If tempVehicleMileage.Operation = "refresh" Then RefreshRecords(tempVehicleMileage)
                    ' Incremented for every row, on success and failure, although only AddRecords
                    ' sends it. With rows refresh, refresh, add in that order, the add goes out
                    ' with request ID 3.
                    requestID = requestID + 1
                Catch ex As Exception
                    ' A failing row still uses up its ID, keeping IDs in step with each row's
                    ' position in the list.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VehicleMileage table. TxnID:" & tempVehicleMileage.TxnID & ". " & ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Checked after each row, so the row in progress finishes first; on cancel
                ' TraceUpdateSave is skipped.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next


            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks VehicleMileage table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "Refresh Records"
    ''' <summary>
    ''' Re-reads one transaction by gIDKEYUpdating, which UpdateQB sets to this row's TxnID, and
    ''' upserts it with the row's UserData, then marks the row Refreshed. The parameter itself is
    ''' used only in the catch's log entry.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempVehicleMileage As VehicleMileage)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks") ' Event

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.VehicleMileage, gIDKEYUpdating)
            GetAttributes(TableNameQB)


            ' Warnings count as success here; only Error severity or an empty reply takes the
            ' error path.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                vehicleMileageList = New List(Of VehicleMileage)
                WalkVehicleMileageQueryRs(vehicleMileageList, gResponse)
                ' If the reply holds no VehicleMileageRet, First throws and the catch records the
                ' error. Otherwise the UserData read from the database row is carried over,
                ' because a parsed record never has one.
                vehicleMileageList.First.UserData = gUserData
                SendResponseToDatabase(vehicleMileageList)

                ' gOperationResult is set right before SetOperationFieldTxnID in every call to it
                ' in this class; the refreshed record's TxnID names the row.
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, vehicleMileageList.First.TxnID)

                RaiseEvent StatusEvent("Record refreshed on the database...") ' Event
            Else
                ' A no-match message adds a warning, but the error is logged and recorded in every
                ' failure case here.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "VehicleMileage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database VehicleMileage Table. " & gStatusMessage, gMyName, False)

                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
#End Region

#Region "Delete Records"
    ''' <summary>
    ''' Deletes one transaction in QuickBooks by its TxnID and keeps the request and reply for
    ''' output. On success it counts the delete and, when gRefreshDatabase is set, removes the row
    ''' from the database as well.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempVehicleMileage As VehicleMileage)
        Try
            'If on trial mode, it wont delete.
            If gIsTrialMode Then
                ' Trial mode returns before any request and before the request and reply lists are
                ' touched, so nothing is recorded for this row.
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks") ' Event
            'Delete records from QuickBooks. Call DeleteRoutine
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' Sends the delete for this TxnID; the lines after read gStatusCode, gResponse,
            ' gResponseQBError and the builder's request text that this call leaves behind.
            DeleteTxnRecordFromQB(_tempVehicleMileage.TxnID, TableNameQB)
            ' Adding the sent XML and the response to the appropriate variables for output.
            gRequestXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
            ' The reply is stored with any QuickBooks error text appended, whether or not the
            ' delete succeeded.
            gResponseXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                ' Deletions so far are reported against the delete total read in UpdateQB.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVehicleMileage.TxnID, gMyName, False)

                If gRefreshDatabase = True Then
                    ' False marks this as a delete from an update run; HandlesDeletedTxnFromQB
                    ' passes True for deletions reported by QuickBooks.
                    DeleteTxnRecordFromDB(TableNameDB, _tempVehicleMileage.TxnID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVehicleMileage.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...") ' Event

                Else ' Database wont be refresh - - - - -
                    ' Without gRefreshDatabase the database row stays, and its operation field is
                    ' not changed.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                Call NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: VehicleMileage. Record: " & _tempVehicleMileage.TxnID & ". " & gStatusMessage, gMyName, False)

                ' Only with gSetOperationFieldToResult is the failed row marked Error in the
                ' database; otherwise the error log and NewError are the only trace of the
                ' failure.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...") ' Event
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Add Records"
    ''' <summary>
    ''' Adds one database row to QuickBooks. It checks the row, builds the request with header, body
    ''' and footer around _requestID, sends it, and records request and reply. On success it counts
    ''' the add and either replaces the database row with what QuickBooks returned or just marks it
    ''' Added; a send failure marks it Error, a pre-check failure only when
    ''' gSetOperationFieldToResult is set.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempVehicleMileage As VehicleMileage, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks") ' Event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' An empty string from CheckBeforeSend_AddRq means the row passed; any text is the
            ' reason it failed and becomes the recorded reply.
            Dim ErrResponse As String = ""
            '---------------------------------------------------------------------------------------------------------------
            ' SECTION TO CHECK BEFORE SENDING THE RECORD TO QUICKBOOKS                                                        |
            ErrResponse = _tempVehicleMileage.CheckBeforeSend_AddRq()                                                         '|
            '---------------------------------------------------------------------------------------------------------------

            If ErrResponse = "" Then
                ' Header, body and footer are built in this order on gXmlBuilder, and
                ' NewSendRequest sends what the builder then holds.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim xmlResponseToRead As String = _tempVehicleMileage.BuildXml_AddRq()
                ' A non-empty return from BuildXml_AddRq (which has logged and recorded the
                ' error) ends this row before anything is sent, and marks it as a failed add.
                If xmlResponseToRead <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, xmlResponseToRead))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...") ' Event
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply replaces gResponse, and GetAttributesFromAddRs reads the status that
                ' the branches below test.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' Whenever the row's operation field is written below, gOperationResult has been
                ' set again first, so this value stands only when no write to the row happens.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Adding the sent XML and the response to the appropriate variables for output.
                gRequestXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gResponse))
                ' As in RefreshRecords, warnings count as success here. Only a successful add is
                ' counted; RecordEvent reports it against gRecordAddCount.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount) ' Event

                    'It is after adding a new record

                    If gRefreshDatabase = True Then
                        'Next 2 lines is to first erase the record from the datbase and then enter it with all the new, updated, values again.
                        DeleteTxnRecordFromDB(TableNameDB, _tempVehicleMileage.TxnID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...") ' Event

                        vehicleMileageList = New List(Of VehicleMileage)
                        ' True makes the walk read VehicleMileageAddRs, so the row is rebuilt from
                        ' what QuickBooks returned, including the TxnID it assigned. That new
                        ' TxnID, not the database's old one, is then used to mark the row Added.
                        WalkVehicleMileageQueryRs(vehicleMileageList, gResponse, True)
                        vehicleMileageList.First.UserData = gUserData
                        SendResponseToDatabase(vehicleMileageList)

                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, vehicleMileageList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...") ' Event


                    Else  ' Database wont be refresh - - - - -
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            ' Without a refresh the row keeps its database TxnID and is marked
                            ' Added only when gSetOperationFieldToResult is set.
                            SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                        End If
                    End If

                Else
                    Call NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: VehicleMileage. " & gStatusMessage, gMyName, False)
                    ' A failed send marks the row Error whatever gSetOperationFieldToResult says.
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...") ' Event
                End If
            Else
                'Adding the sent XML and the response to the appropriate variables for output. 
                gRequestXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
                ' Nothing was sent for a row that failed the pre-check; the check's message is
                ' stored as the reply, beside the builder's current request text.
                gResponseXmlList.Add(Tuple.Create(_tempVehicleMileage.TxnID, ErrResponse))
                glog.LogEntry(gError, "VehicleMileage table. TxnID: " & _tempVehicleMileage.TxnID & ". Error . " & ErrResponse, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", ErrResponse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...") ' Event
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Parse responses from QuickBooks and send it to the Database."
    ''' <summary>
    ''' Passes the batch to the writer for gDatabaseSchema.DbType; Azure shares the SQL Server
    ''' writer, and a type not listed writes nothing. The writers catch per-record errors
    ''' themselves, so this catch only logs failures outside them, without NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _vehicleMileageList As List(Of VehicleMileage))
        Try
            'Determine which database type we are using
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_vehicleMileageList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending VehicleMileage Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

#Region "SendResponseToDatabase - Methods for each db type."
    ''' <summary>
    ''' Upserts each record into the Access table through OleDb: a COUNT by TxnID picks UPDATE or
    ''' INSERT, and both statements are built field by field, adding each parameter together with
    ''' its SQL fragment. Each record is its own statement with no transaction, so records written
    ''' before a failure or a cancel stay.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _vehicleMileageList As List(Of VehicleMileage))

        Dim sqlAccess As String = ""
        Dim strTempAccess As String = ""
        Dim strTempAccess2 As String = ""
        Dim strTempAccess3 As String = ""
        ' Declared outside the loop, so when the existence check is skipped the value from before
        ' is kept; it starts at 0, which means insert.
        Dim resultAccess As Object = 0
        For Each vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                ' Cancel stops the whole batch at the next record and raises CancelEvent; rows
                ' already written are kept.
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                ' Cleared so that a failure before this record's statement is built does not log
                ' the previous record's SQL.
                strTempAccess = ""

                RaiseEvent StatusEvent("Sending to database: VehicleMileage") ' Event

                '--------------------------------------------------------------------------------------------------
                '------------------------ CHECK IF RECORD ALREADY EXIST IN THE DB TABLE ---------------------------
                sqlAccess = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"

                ' The lookup is skipped only when user data is not supported, gAppendData is
                ' non-empty (such as del) and the table had no records, as after a del load
                ' cleared or recreated it. The result then stays 0 and every record is inserted
                ' without a lookup.
                If (gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True) Then
                    commandAccess = New OleDbCommand(sqlAccess, oConnAccess)
                    ' If turns a Nothing TxnID into an empty string for the parameter; elsewhere
                    ' VB's <> "" comparison already treats Nothing and empty alike.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(vehicleMileage.TxnID, ""))
                    ' ExecuteScalar returns the COUNT as an object, and the late-bound > 0 below
                    ' compares it as a number.
                    resultAccess = commandAccess.ExecuteScalar()
                End If

                ' If result >0 then udate record, else add record
                If resultAccess > 0 Then
                    strTempAccess = "UPDATE vehiclemileage Set "
                    ' The OleDb provider used with Access binds parameters by position, not by
                    ' name, so each AddWithValue must come in the same order as its placeholder in
                    ' the text. Each field adds its parameter and its fragment together, and TxnID
                    ' is added last because WHERE is appended last.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' Only TimeCreated is written without a leading comma. When it is empty,
                        ' the comma left after "Set " is removed before the WHERE is appended.
                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTempAccess = strTempAccess & "TimeCreated=@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            ' Dates and numbers go through Convert.ToDateTime and
                            ' Convert.ToDecimal with the current culture; text that does not
                            ' convert throws, and the catch at the end of the loop skips the whole
                            ' record.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTempAccess = strTempAccess & ",TimeModified=@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTempAccess = strTempAccess & ",EditSequence=@EditSequence"
                        End If

                        ' Reference fields, Notes and BillableStatus are always in the UPDATE and
                        ' set to DBNull when empty, so an update clears them. For example, a
                        ' record whose CustomerRef is absent writes NULL to both CustomerRef
                        ' columns.
                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_ListID", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",VehicleRef_ListID=@VehicleRef_ListID"

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_FullName", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",VehicleRef_FullName=@VehicleRef_FullName"

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",ItemRef_ListID=@ItemRef_ListID"

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",ItemRef_FullName=@ItemRef_FullName"

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",ClassRef_ListID=@ClassRef_ListID"

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",ClassRef_FullName=@ClassRef_FullName"

                        ' Empty trip dates, odometer readings, miles, rates and amounts are left
                        ' out of the SET list rather than nulled, so those columns keep their
                        ' stored values.
                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTempAccess = strTempAccess & ",TripStartDate=@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTempAccess = strTempAccess & ",TripEndDate=@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTempAccess = strTempAccess & ",OdometerStart=@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTempAccess = strTempAccess & ",OdometerEnd=@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTempAccess = strTempAccess & ",TotalMiles=@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",Notes=@Notes"

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        strTempAccess = strTempAccess & ",BillableStatus=@BillableStatus"

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTempAccess = strTempAccess & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTempAccess = strTempAccess & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTempAccess = strTempAccess & ",BillableRate=@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTempAccess = strTempAccess & ",BillableAmount=@BillableAmount"
                        End If

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR AFTER THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.UserData <> "" Then
                            ' UserData is written only when set. WalkVehicleMileageRet never sets
                            ' it, so a populate keeps any UserData already in the row, while
                            ' RefreshRecords and AddRecords copy it over before writing.
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTempAccess = strTempAccess & ",UserData=@UserData"
                        End If

                        strTempAccess = strTempAccess.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTempAccess = strTempAccess & " WHERE TxnID=@TxnID"
                        End If

                        ' The command is bound to oConnAccess only once fully built and is run
                        ' immediately, so the connection must be open already.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strTempAccess
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted per statement run, whether or not any column actually changed;
                    ' RecordEvent reports this count added to gRowsAdded.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strTempAccess2 = ""
                    strTempAccess3 = ""
                    ' The column list and the VALUES list are built side by side; only non-empty
                    ' properties get a column, so missing values are left to the table's defaults.
                    ' TxnID starts both lists without a comma and each later field adds one.
                    strTempAccess = "INSERT INTO vehiclemileage ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR BEFORE THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTempAccess2 = strTempAccess2 & "TxnID"
                            strTempAccess3 = strTempAccess3 & "@TxnID"
                        End If

                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTempAccess2 = strTempAccess2 & ",TimeCreated"
                            strTempAccess3 = strTempAccess3 & ",@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTempAccess2 = strTempAccess2 & ",TimeModified"
                            strTempAccess3 = strTempAccess3 & ",@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTempAccess2 = strTempAccess2 & ",EditSequence"
                            strTempAccess3 = strTempAccess3 & ",@EditSequence"
                        End If

                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                            strTempAccess2 = strTempAccess2 & ",VehicleRef_ListID"
                            strTempAccess3 = strTempAccess3 & ",@VehicleRef_ListID"
                        End If

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                            strTempAccess2 = strTempAccess2 & ",VehicleRef_FullName"
                            strTempAccess3 = strTempAccess3 & ",@VehicleRef_FullName"
                        End If

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                            strTempAccess2 = strTempAccess2 & ",CustomerRef_ListID"
                            strTempAccess3 = strTempAccess3 & ",@CustomerRef_ListID"
                        End If

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                            strTempAccess2 = strTempAccess2 & ",CustomerRef_FullName"
                            strTempAccess3 = strTempAccess3 & ",@CustomerRef_FullName"
                        End If

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                            strTempAccess2 = strTempAccess2 & ",ItemRef_ListID"
                            strTempAccess3 = strTempAccess3 & ",@ItemRef_ListID"
                        End If

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                            strTempAccess2 = strTempAccess2 & ",ItemRef_FullName"
                            strTempAccess3 = strTempAccess3 & ",@ItemRef_FullName"
                        End If

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                            strTempAccess2 = strTempAccess2 & ",ClassRef_ListID"
                            strTempAccess3 = strTempAccess3 & ",@ClassRef_ListID"
                        End If

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                            strTempAccess2 = strTempAccess2 & ",ClassRef_FullName"
                            strTempAccess3 = strTempAccess3 & ",@ClassRef_FullName"
                        End If

                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTempAccess2 = strTempAccess2 & ",TripStartDate"
                            strTempAccess3 = strTempAccess3 & ",@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTempAccess2 = strTempAccess2 & ",TripEndDate"
                            strTempAccess3 = strTempAccess3 & ",@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTempAccess2 = strTempAccess2 & ",OdometerStart"
                            strTempAccess3 = strTempAccess3 & ",@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTempAccess2 = strTempAccess2 & ",OdometerEnd"
                            strTempAccess3 = strTempAccess3 & ",@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTempAccess2 = strTempAccess2 & ",TotalMiles"
                            strTempAccess3 = strTempAccess3 & ",@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                            strTempAccess2 = strTempAccess2 & ",Notes"
                            strTempAccess3 = strTempAccess3 & ",@Notes"
                        End If

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                            strTempAccess2 = strTempAccess2 & ",BillableStatus"
                            strTempAccess3 = strTempAccess3 & ",@BillableStatus"
                        End If

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTempAccess2 = strTempAccess2 & ",StandardMileageRate"
                            strTempAccess3 = strTempAccess3 & ",@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTempAccess2 = strTempAccess2 & ",StandardMileageTotalAmount"
                            strTempAccess3 = strTempAccess3 & ",@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTempAccess2 = strTempAccess2 & ",BillableRate"
                            strTempAccess3 = strTempAccess3 & ",@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTempAccess2 = strTempAccess2 & ",BillableAmount"
                            strTempAccess3 = strTempAccess3 & ",@BillableAmount"
                        End If

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR AFTER THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTempAccess2 = strTempAccess2 & ",UserData"
                            strTempAccess3 = strTempAccess3 & ",@UserData"
                        End If

                        ' For example, a record with only TxnID, TimeCreated and Notes gives
                        ' INSERT INTO vehiclemileage ( TxnID,TimeCreated,Notes ) VALUES (
                        ' @TxnID,@TimeCreated,@Notes ), with its three parameters added in that
                        ' same order.
                        strTempAccess = strTempAccess & strTempAccess2 & " ) VALUES ( " & strTempAccess3 & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strTempAccess
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Raised after every record; with 40 inserts and 10 updates so far it reports 50
                ' against gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' A failing record is logged with its TxnID and the SQL built so far, recorded
                ' with no key, and the loop moves on to the next record.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & vehicleMileage.TxnID & ". " & strTempAccess & " " & ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert as AccessPopulate through SqlClient; it also serves Azure. SqlClient matches
    ''' parameters by name, so their order does not matter here, but the SQL text and the rules for
    ''' empty values are identical.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _vehicleMileageList As List(Of VehicleMileage))

        Dim sqlSQL As String = ""
        ' Same roles as in the Access writer: strTemp is the statement, strTemp2 and strTemp3 the
        ' INSERT's column and value lists, and result2 the lookup result kept across records.
        Dim strTemp As String = ""
        Dim strTemp2 As String = ""
        Dim strTemp3 As String = ""
        Dim result2 As Object = 0
        For Each vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                strTemp = ""

                RaiseEvent StatusEvent("Sending to database: VehicleMileage") ' Event

                '--------------------------------------------------------------------------------------------------
                '------------------------ CHECK IF RECORD ALREADY EXIST IN THE DB TABLE ---------------------------
                sqlSQL = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"

                ' Same rule as the Access writer: with a non-empty gAppendData, no user data
                ' support and a table that had no rows, every record is inserted without a lookup.
                If (gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True) Then
                    ' The lookup and the write both run on oConnSQL, which is the connection for
                    ' Azure as well as SQL Server.
                    commandSQL = New SqlCommand(sqlSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(vehicleMileage.TxnID, ""))
                    result2 = commandSQL.ExecuteScalar()
                End If

                ' If result >0 then udate record, else add record
                If result2 > 0 Then
                    strTemp = "UPDATE vehiclemileage Set "
                    commandSQL = New SqlCommand
                    ' With SqlClient each @name in the text is matched to the parameter of the
                    ' same name, so a new field can be added at any point as long as the two names
                    ' agree.
                    With commandSQL
                        .Parameters.Clear()

                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTemp = strTemp & "TimeCreated=@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTemp = strTemp & ",TimeModified=@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTemp = strTemp & ",EditSequence=@EditSequence"
                        End If

                        ' As in the Access writer, empty references, Notes and BillableStatus are
                        ' set to NULL on update.
                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",VehicleRef_ListID=@VehicleRef_ListID"

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",VehicleRef_FullName=@VehicleRef_FullName"

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ItemRef_ListID=@ItemRef_ListID"

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ItemRef_FullName=@ItemRef_FullName"

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ClassRef_ListID=@ClassRef_ListID"

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ClassRef_FullName=@ClassRef_FullName"

                        ' Empty dates and numbers stay out of the SET list and keep their stored
                        ' values.
                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTemp = strTemp & ",TripStartDate=@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTemp = strTemp & ",TripEndDate=@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTemp = strTemp & ",OdometerStart=@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTemp = strTemp & ",OdometerEnd=@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTemp = strTemp & ",TotalMiles=@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                        Else
                            ' A record whose Notes element is absent clears the stored notes on
                            ' update.
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",Notes=@Notes"

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",BillableStatus=@BillableStatus"

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTemp = strTemp & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTemp = strTemp & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTemp = strTemp & ",BillableRate=@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTemp = strTemp & ",BillableAmount=@BillableAmount"
                        End If

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR AFTER THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.UserData <> "" Then
                            ' As in the Access writer, UserData is written only when present, so a
                            ' populate keeps what is stored.
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTemp = strTemp & ",UserData=@UserData"
                        End If

                        ' Removes the comma left after Set when TimeCreated was empty, as in the
                        ' Access writer.
                        strTemp = strTemp.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTemp = strTemp & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted per update run, as in the Access writer.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strTemp2 = ""
                    strTemp3 = ""
                    ' Only non-empty properties become columns, as in the Access writer; the
                    ' parameter order here need not follow the text.
                    strTemp = "INSERT INTO vehiclemileage ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR BEFORE THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTemp2 = strTemp2 & "TxnID"
                            strTemp3 = strTemp3 & "@TxnID"
                        End If

                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTemp2 = strTemp2 & ",TimeCreated"
                            strTemp3 = strTemp3 & ",@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTemp2 = strTemp2 & ",TimeModified"
                            strTemp3 = strTemp3 & ",@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTemp2 = strTemp2 & ",EditSequence"
                            strTemp3 = strTemp3 & ",@EditSequence"
                        End If

                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                            strTemp2 = strTemp2 & ",VehicleRef_ListID"
                            strTemp3 = strTemp3 & ",@VehicleRef_ListID"
                        End If

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                            strTemp2 = strTemp2 & ",VehicleRef_FullName"
                            strTemp3 = strTemp3 & ",@VehicleRef_FullName"
                        End If

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                            strTemp2 = strTemp2 & ",CustomerRef_ListID"
                            strTemp3 = strTemp3 & ",@CustomerRef_ListID"
                        End If

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                            strTemp2 = strTemp2 & ",CustomerRef_FullName"
                            strTemp3 = strTemp3 & ",@CustomerRef_FullName"
                        End If

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                            strTemp2 = strTemp2 & ",ItemRef_ListID"
                            strTemp3 = strTemp3 & ",@ItemRef_ListID"
                        End If

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                            strTemp2 = strTemp2 & ",ItemRef_FullName"
                            strTemp3 = strTemp3 & ",@ItemRef_FullName"
                        End If

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                            strTemp2 = strTemp2 & ",ClassRef_ListID"
                            strTemp3 = strTemp3 & ",@ClassRef_ListID"
                        End If

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                            strTemp2 = strTemp2 & ",ClassRef_FullName"
                            strTemp3 = strTemp3 & ",@ClassRef_FullName"
                        End If

                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTemp2 = strTemp2 & ",TripStartDate"
                            strTemp3 = strTemp3 & ",@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTemp2 = strTemp2 & ",TripEndDate"
                            strTemp3 = strTemp3 & ",@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTemp2 = strTemp2 & ",OdometerStart"
                            strTemp3 = strTemp3 & ",@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTemp2 = strTemp2 & ",OdometerEnd"
                            strTemp3 = strTemp3 & ",@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTemp2 = strTemp2 & ",TotalMiles"
                            strTemp3 = strTemp3 & ",@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                            strTemp2 = strTemp2 & ",Notes"
                            strTemp3 = strTemp3 & ",@Notes"
                        End If

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                            strTemp2 = strTemp2 & ",BillableStatus"
                            strTemp3 = strTemp3 & ",@BillableStatus"
                        End If

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTemp2 = strTemp2 & ",StandardMileageRate"
                            strTemp3 = strTemp3 & ",@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTemp2 = strTemp2 & ",StandardMileageTotalAmount"
                            strTemp3 = strTemp3 & ",@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTemp2 = strTemp2 & ",BillableRate"
                            strTemp3 = strTemp3 & ",@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTemp2 = strTemp2 & ",BillableAmount"
                            strTemp3 = strTemp3 & ",@BillableAmount"
                        End If

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR AFTER THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTemp2 = strTemp2 & ",UserData"
                            strTemp3 = strTemp3 & ",@UserData"
                        End If

                        ' The statement joins the two lists; a record with TxnID and TotalMiles
                        ' only gives INSERT INTO vehiclemileage ( TxnID,TotalMiles ) VALUES (
                        ' @TxnID,@TotalMiles ).
                        strTemp = strTemp & strTemp2 & " ) VALUES ( " & strTemp3 & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress after every record, counting inserts and updates together against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The record is skipped with its SQL text in the log, and the loop carries on with
                ' the next one.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vehicleMileage.TxnID & ". " & strTemp & " " & ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert as AccessPopulate through MySqlCommand from MySql.Data, with @ parameters
    ''' matched by name; the SQL text and the rules for empty values follow the SQL Server writer.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _vehicleMileageList As List(Of VehicleMileage))

        Dim sqlMySQL As String = ""
        ' strTemp holds the statement, strTemp2 and strTemp3 the INSERT's column and value lists,
        ' and result2 the lookup result kept across records.
        Dim strTemp As String = ""
        Dim strTemp2 As String = ""
        Dim strTemp3 As String = ""
        Dim result2 As Object = 0
        For Each vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                strTemp = ""

                RaiseEvent StatusEvent("Sending to database: VehicleMileage") ' Event

                '--------------------------------------------------------------------------------------------------
                '------------------------ CHECK IF RECORD ALREADY EXIST IN THE DB TABLE ---------------------------
                sqlMySQL = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"

                ' Same lookup rule as the other writers: the check is skipped, and every record
                ' inserted, only for a non-empty gAppendData with no user data support and a table
                ' that had no rows.
                If (gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True) Then
                    ' The lookup and the write both run on oConnMySQL, which must be open.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlMySQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(vehicleMileage.TxnID, ""))
                    result2 = commandMySQL.ExecuteScalar()
                End If

                ' If result >0 then udate record, else add record
                If result2 > 0 Then
                    strTemp = "UPDATE vehiclemileage Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        ' Parameters are matched by name, so the order of the adds below does not
                        ' have to follow the text.
                        .Parameters.Clear()
                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTemp = strTemp & "TimeCreated=@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTemp = strTemp & ",TimeModified=@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTemp = strTemp & ",EditSequence=@EditSequence"
                        End If

                        ' Empty references, Notes and BillableStatus are set to NULL on update, as
                        ' in the Access and SQL Server writers.
                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",VehicleRef_ListID=@VehicleRef_ListID"

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VehicleRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",VehicleRef_FullName=@VehicleRef_FullName"

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ItemRef_ListID=@ItemRef_ListID"

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ItemRef_FullName=@ItemRef_FullName"

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ClassRef_ListID=@ClassRef_ListID"

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",ClassRef_FullName=@ClassRef_FullName"

                        ' Empty dates and numbers stay out of the SET list and keep their stored
                        ' values.
                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTemp = strTemp & ",TripStartDate=@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTemp = strTemp & ",TripEndDate=@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTemp = strTemp & ",OdometerStart=@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTemp = strTemp & ",OdometerEnd=@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTemp = strTemp & ",TotalMiles=@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",Notes=@Notes"

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                        Else
                            .Parameters.AddWithValue("@BillableStatus", Convert.DBNull)
                        End If
                        strTemp = strTemp & ",BillableStatus=@BillableStatus"

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTemp = strTemp & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTemp = strTemp & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTemp = strTemp & ",BillableRate=@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTemp = strTemp & ",BillableAmount=@BillableAmount"
                        End If

                        If vehicleMileage.UserData <> "" Then
                            ' UserData is written only when present, so a populate keeps what the
                            ' row already has.
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTemp = strTemp & ",UserData=@UserData"
                        End If

                        ' Removes the comma left after Set when TimeCreated was empty.
                        strTemp = strTemp.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTemp = strTemp & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counted per update run, whether or not any column changed.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strTemp2 = ""
                    strTemp3 = ""
                    ' Only non-empty properties become columns, so missing values are left to the
                    ' table's defaults.
                    strTemp = "INSERT INTO vehiclemileage ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vehicleMileage.TxnID)
                            strTemp2 = strTemp2 & "TxnID"
                            strTemp3 = strTemp3 & "@TxnID"
                        End If

                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated))
                            strTemp2 = strTemp2 & ",TimeCreated"
                            strTemp3 = strTemp3 & ",@TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified))
                            strTemp2 = strTemp2 & ",TimeModified"
                            strTemp3 = strTemp3 & ",@TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vehicleMileage.EditSequence)
                            strTemp2 = strTemp2 & ",EditSequence"
                            strTemp3 = strTemp3 & ",@EditSequence"
                        End If

                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", vehicleMileage.VehicleRef_ListID)
                            strTemp2 = strTemp2 & ",VehicleRef_ListID"
                            strTemp3 = strTemp3 & ",@VehicleRef_ListID"
                        End If

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", vehicleMileage.VehicleRef_FullName)
                            strTemp2 = strTemp2 & ",VehicleRef_FullName"
                            strTemp3 = strTemp3 & ",@VehicleRef_FullName"
                        End If

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", vehicleMileage.CustomerRef_ListID)
                            strTemp2 = strTemp2 & ",CustomerRef_ListID"
                            strTemp3 = strTemp3 & ",@CustomerRef_ListID"
                        End If

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", vehicleMileage.CustomerRef_FullName)
                            strTemp2 = strTemp2 & ",CustomerRef_FullName"
                            strTemp3 = strTemp3 & ",@CustomerRef_FullName"
                        End If

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", vehicleMileage.ItemRef_ListID)
                            strTemp2 = strTemp2 & ",ItemRef_ListID"
                            strTemp3 = strTemp3 & ",@ItemRef_ListID"
                        End If

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", vehicleMileage.ItemRef_FullName)
                            strTemp2 = strTemp2 & ",ItemRef_FullName"
                            strTemp3 = strTemp3 & ",@ItemRef_FullName"
                        End If

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vehicleMileage.ClassRef_ListID)
                            strTemp2 = strTemp2 & ",ClassRef_ListID"
                            strTemp3 = strTemp3 & ",@ClassRef_ListID"
                        End If

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vehicleMileage.ClassRef_FullName)
                            strTemp2 = strTemp2 & ",ClassRef_FullName"
                            strTemp3 = strTemp3 & ",@ClassRef_FullName"
                        End If

                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate))
                            strTemp2 = strTemp2 & ",TripStartDate"
                            strTemp3 = strTemp3 & ",@TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate))
                            strTemp2 = strTemp2 & ",TripEndDate"
                            strTemp3 = strTemp3 & ",@TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart))
                            strTemp2 = strTemp2 & ",OdometerStart"
                            strTemp3 = strTemp3 & ",@OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd))
                            strTemp2 = strTemp2 & ",OdometerEnd"
                            strTemp3 = strTemp3 & ",@OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles))
                            strTemp2 = strTemp2 & ",TotalMiles"
                            strTemp3 = strTemp3 & ",@TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vehicleMileage.Notes)
                            strTemp2 = strTemp2 & ",Notes"
                            strTemp3 = strTemp3 & ",@Notes"
                        End If

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", vehicleMileage.BillableStatus)
                            strTemp2 = strTemp2 & ",BillableStatus"
                            strTemp3 = strTemp3 & ",@BillableStatus"
                        End If

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate))
                            strTemp2 = strTemp2 & ",StandardMileageRate"
                            strTemp3 = strTemp3 & ",@StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount))
                            strTemp2 = strTemp2 & ",StandardMileageTotalAmount"
                            strTemp3 = strTemp3 & ",@StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate))
                            strTemp2 = strTemp2 & ",BillableRate"
                            strTemp3 = strTemp3 & ",@BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount))
                            strTemp2 = strTemp2 & ",BillableAmount"
                            strTemp3 = strTemp3 & ",@BillableAmount"
                        End If

                        If vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vehicleMileage.UserData)
                            strTemp2 = strTemp2 & ",UserData"
                            strTemp3 = strTemp3 & ",@UserData"
                        End If

                        ' Joins the column list and the value list into the INSERT, in the same
                        ' form as the SQL Server writer.
                        strTemp = strTemp & strTemp2 & " ) VALUES ( " & strTemp3 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress after every record, counting inserts and updates together against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The record is skipped with its SQL text in the log, and the loop carries on with
                ' the next one.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vehicleMileage.TxnID & ". " & strTemp & " " & ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' This is the same upsert as AccessPopulate, through Oracle.ManagedDataAccess with ":"
    ''' placeholders. The difference: empty reference, Notes and BillableStatus values are left
    ''' out of the UPDATE instead of being set to null.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _vehicleMileageList As List(Of VehicleMileage))

        ' OracleCommand binds by position unless BindByName is set, and it is not set here, so as
        ' in the Access writer each parameter must be added in the order its :name placeholder
        ' appears in the text.
        Dim sqlOracle As String = ""
        Dim strTemp As String = ""
        Dim strTemp2 As String = ""
        Dim strTemp3 As String = ""
        Dim result2 As Object = 0
        For Each vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                strTemp = ""

                RaiseEvent StatusEvent("Sending to database: VehicleMileage") ' Event

                '--------------------------------------------------------------------------------------------------
                '------------------------ CHECK IF RECORD ALREADY EXIST IN THE DB TABLE ---------------------------
                sqlOracle = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = :TxnID"

                ' Same lookup rule as the other writers: the check is skipped, and every record
                ' inserted, only for a non-empty gAppendData with no user data support and a table
                ' that had no rows.
                If (gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True) Then
                    commandOracle = New OracleCommand(sqlOracle, oConnOracle)
                    ' The parameter name has no colon; the colon belongs only to the placeholder
                    ' in the text.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(vehicleMileage.TxnID, "")))
                    result2 = commandOracle.ExecuteScalar()
                End If

                ' If result >0 then udate record, else add record
                If result2 > 0 Then
                    strTemp = "UPDATE vehiclemileage Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' Each field below adds its parameter and its fragment together, which
                        ' keeps parameter order and placeholder order the same.
                        .Parameters.Clear()
                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated)))
                            strTemp = strTemp & "TimeCreated=:TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified)))
                            strTemp = strTemp & ",TimeModified=:TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", vehicleMileage.EditSequence))
                            strTemp = strTemp & ",EditSequence=:EditSequence"
                        End If

                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_ListID", vehicleMileage.VehicleRef_ListID))
                            strTemp = strTemp & ",VehicleRef_ListID=:VehicleRef_ListID"
                        End If

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_FullName", vehicleMileage.VehicleRef_FullName))
                            strTemp = strTemp & ",VehicleRef_FullName=:VehicleRef_FullName"
                        End If

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", vehicleMileage.CustomerRef_ListID))
                            strTemp = strTemp & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", vehicleMileage.CustomerRef_FullName))
                            strTemp = strTemp & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", vehicleMileage.ItemRef_ListID))
                            strTemp = strTemp & ",ItemRef_ListID=:ItemRef_ListID"
                        End If

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", vehicleMileage.ItemRef_FullName))
                            strTemp = strTemp & ",ItemRef_FullName=:ItemRef_FullName"
                        End If

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", vehicleMileage.ClassRef_ListID))
                            strTemp = strTemp & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", vehicleMileage.ClassRef_FullName))
                            strTemp = strTemp & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate)))
                            strTemp = strTemp & ",TripStartDate=:TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate)))
                            strTemp = strTemp & ",TripEndDate=:TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart)))
                            strTemp = strTemp & ",OdometerStart=:OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd)))
                            strTemp = strTemp & ",OdometerEnd=:OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.Add(New OracleParameter("TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles)))
                            strTemp = strTemp & ",TotalMiles=:TotalMiles"
                        End If

                        ' For example, when QuickBooks returns no Notes, an Oracle update keeps
                        ' the stored notes, while the other writers set that column to NULL.
                        If vehicleMileage.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", vehicleMileage.Notes))
                            strTemp = strTemp & ",Notes=:Notes"
                        End If

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", vehicleMileage.BillableStatus))
                            strTemp = strTemp & ",BillableStatus=:BillableStatus"
                        End If

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate)))
                            strTemp = strTemp & ",StandardMileageRate=:StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount)))
                            strTemp = strTemp & ",StandardMileageTotalAmount=:StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.Add(New OracleParameter("BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate)))
                            strTemp = strTemp & ",BillableRate=:BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.Add(New OracleParameter("BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount)))
                            strTemp = strTemp & ",BillableAmount=:BillableAmount"
                        End If

                        ' HERE WE ADD EACH SPECIFIC FIELD FOR AFTER THE TABLE DB IS LAST UPDATE
                        If vehicleMileage.UserData <> "" Then
                            ' UserData is written only when present, so a populate keeps what the
                            ' row already has.
                            .Parameters.Add(New OracleParameter("UserData", vehicleMileage.UserData))
                            strTemp = strTemp & ",UserData=:UserData"
                        End If

                        ' Removes the comma left after Set when TimeCreated was empty.
                        strTemp = strTemp.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")
                        ' TxnID is added last to both the text and the parameters, which
                        ' positional binding needs because WHERE comes last.
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", vehicleMileage.TxnID))
                            strTemp = strTemp & " WHERE TxnID=:TxnID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted per update run, whether or not any column changed.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strTemp2 = ""
                    strTemp3 = ""
                    strTemp = "INSERT INTO vehiclemileage ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' The column list and the :placeholder list grow together, so the
                        ' parameter order matches the VALUES order.
                        .Parameters.Clear()
                        If vehicleMileage.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", vehicleMileage.TxnID))
                            strTemp2 = strTemp2 & "TxnID"
                            strTemp3 = strTemp3 & ":TxnID"
                        End If

                        If vehicleMileage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vehicleMileage.TimeCreated)))
                            strTemp2 = strTemp2 & ",TimeCreated"
                            strTemp3 = strTemp3 & ",:TimeCreated"
                        End If

                        If vehicleMileage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vehicleMileage.TimeModified)))
                            strTemp2 = strTemp2 & ",TimeModified"
                            strTemp3 = strTemp3 & ",:TimeModified"
                        End If

                        If vehicleMileage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", vehicleMileage.EditSequence))
                            strTemp2 = strTemp2 & ",EditSequence"
                            strTemp3 = strTemp3 & ",:EditSequence"
                        End If

                        If vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_ListID", vehicleMileage.VehicleRef_ListID))
                            strTemp2 = strTemp2 & ",VehicleRef_ListID"
                            strTemp3 = strTemp3 & ",:VehicleRef_ListID"
                        End If

                        If vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_FullName", vehicleMileage.VehicleRef_FullName))
                            strTemp2 = strTemp2 & ",VehicleRef_FullName"
                            strTemp3 = strTemp3 & ",:VehicleRef_FullName"
                        End If

                        If vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", vehicleMileage.CustomerRef_ListID))
                            strTemp2 = strTemp2 & ",CustomerRef_ListID"
                            strTemp3 = strTemp3 & ",:CustomerRef_ListID"
                        End If

                        If vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", vehicleMileage.CustomerRef_FullName))
                            strTemp2 = strTemp2 & ",CustomerRef_FullName"
                            strTemp3 = strTemp3 & ",:CustomerRef_FullName"
                        End If

                        If vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", vehicleMileage.ItemRef_ListID))
                            strTemp2 = strTemp2 & ",ItemRef_ListID"
                            strTemp3 = strTemp3 & ",:ItemRef_ListID"
                        End If

                        If vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", vehicleMileage.ItemRef_FullName))
                            strTemp2 = strTemp2 & ",ItemRef_FullName"
                            strTemp3 = strTemp3 & ",:ItemRef_FullName"
                        End If

                        If vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", vehicleMileage.ClassRef_ListID))
                            strTemp2 = strTemp2 & ",ClassRef_ListID"
                            strTemp3 = strTemp3 & ",:ClassRef_ListID"
                        End If

                        If vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", vehicleMileage.ClassRef_FullName))
                            strTemp2 = strTemp2 & ",ClassRef_FullName"
                            strTemp3 = strTemp3 & ",:ClassRef_FullName"
                        End If

                        If vehicleMileage.TripStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripStartDate", Convert.ToDateTime(vehicleMileage.TripStartDate)))
                            strTemp2 = strTemp2 & ",TripStartDate"
                            strTemp3 = strTemp3 & ",:TripStartDate"
                        End If

                        If vehicleMileage.TripEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripEndDate", Convert.ToDateTime(vehicleMileage.TripEndDate)))
                            strTemp2 = strTemp2 & ",TripEndDate"
                            strTemp3 = strTemp3 & ",:TripEndDate"
                        End If

                        If vehicleMileage.OdometerStart <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerStart", Convert.ToDecimal(vehicleMileage.OdometerStart)))
                            strTemp2 = strTemp2 & ",OdometerStart"
                            strTemp3 = strTemp3 & ",:OdometerStart"
                        End If

                        If vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerEnd", Convert.ToDecimal(vehicleMileage.OdometerEnd)))
                            strTemp2 = strTemp2 & ",OdometerEnd"
                            strTemp3 = strTemp3 & ",:OdometerEnd"
                        End If

                        If vehicleMileage.TotalMiles <> "" Then
                            .Parameters.Add(New OracleParameter("TotalMiles", Convert.ToDecimal(vehicleMileage.TotalMiles)))
                            strTemp2 = strTemp2 & ",TotalMiles"
                            strTemp3 = strTemp3 & ",:TotalMiles"
                        End If

                        If vehicleMileage.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", vehicleMileage.Notes))
                            strTemp2 = strTemp2 & ",Notes"
                            strTemp3 = strTemp3 & ",:Notes"
                        End If

                        If vehicleMileage.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", vehicleMileage.BillableStatus))
                            strTemp2 = strTemp2 & ",BillableStatus"
                            strTemp3 = strTemp3 & ",:BillableStatus"
                        End If

                        If vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageRate", Convert.ToDecimal(vehicleMileage.StandardMileageRate)))
                            strTemp2 = strTemp2 & ",StandardMileageRate"
                            strTemp3 = strTemp3 & ",:StandardMileageRate"
                        End If

                        If vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageTotalAmount", Convert.ToDecimal(vehicleMileage.StandardMileageTotalAmount)))
                            strTemp2 = strTemp2 & ",StandardMileageTotalAmount"
                            strTemp3 = strTemp3 & ",:StandardMileageTotalAmount"
                        End If

                        If vehicleMileage.BillableRate <> "" Then
                            .Parameters.Add(New OracleParameter("BillableRate", Convert.ToDecimal(vehicleMileage.BillableRate)))
                            strTemp2 = strTemp2 & ",BillableRate"
                            strTemp3 = strTemp3 & ",:BillableRate"
                        End If

                        If vehicleMileage.BillableAmount <> "" Then
                            .Parameters.Add(New OracleParameter("BillableAmount", Convert.ToDecimal(vehicleMileage.BillableAmount)))
                            strTemp2 = strTemp2 & ",BillableAmount"
                            strTemp3 = strTemp3 & ",:BillableAmount"
                        End If

                        If vehicleMileage.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", vehicleMileage.UserData))
                            strTemp2 = strTemp2 & ",UserData"
                            strTemp3 = strTemp3 & ",:UserData"
                        End If

                        ' For example, a record with TxnID and Notes only gives INSERT INTO
                        ' vehiclemileage ( TxnID,Notes ) VALUES ( :TxnID,:Notes ), with the two
                        ' parameters added in that order.
                        strTemp = strTemp & strTemp2 & " ) VALUES ( " & strTemp3 & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strTemp
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress after every record, counting inserts and updates together against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The record is skipped with its SQL text in the log, and the loop carries on with
                ' the next one.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vehicleMileage.TxnID & ". " & strTemp & " " & ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub
#End Region

#End Region

#Region "Walk the QB XML response and load it into the database."

#Region "Walk the response"
    ''' <summary>
    ''' Parses one QuickBooks reply and appends a VehicleMileage for each VehicleMileageRet it
    ''' finds; every read path uses it, the worker thread included. It only adds to the caller's
    ''' list, never clears it, and a parse error is logged and leaves the list holding whatever was
    ''' added before the error.
    ''' </summary>
    Private Sub WalkVehicleMileageQueryRs(ByVal _vehicleMileageList As List(Of VehicleMileage), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            ' On cancel the list is returned unchanged.
            If gCancel Then Return

            Dim gXMLDoc As New XmlDocument
            ' With no resolver set, references in the XML to external DTDs or entities are not
            ' fetched.
            gXMLDoc.XmlResolver = Nothing
            ' The worker thread, RefreshRecords and AddRecords pass the reply explicitly; the
            ' other paths parse gResponse.
            If _Response <> "" Then
                gXMLDoc.LoadXml(_Response)
            Else
                gXMLDoc.LoadXml(gResponse)
            End If

            Dim responseNodeList As XmlNodeList
            ' _AddRs picks the add reply's wrapper element; the same record walk is used for both
            ' kinds of reply.
            If _AddRs Then
                responseNodeList = gXMLDoc.GetElementsByTagName("VehicleMileageAddRs")
            Else
                responseNodeList = gXMLDoc.GetElementsByTagName("VehicleMileageQueryRs")
            End If

            ' In a VehicleMileageQueryRs
            If responseNodeList.Count > 0 Then 'must have data
                ' Only the first wrapper element is kept, in gResponseNode.
                gResponseNode = responseNodeList.Item(0)

                ' Tests the status set before this call, not a value read from this document. A
                ' negative code adds nothing, and a non-numeric one throws into the catch.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' The leading // makes this search the whole document, not only the first wrapper,
                ' so every VehicleMileageRet in the reply is collected.
                Dim responseNodeList2 As XmlNodeList = gResponseNode.SelectNodes("//VehicleMileageRet")

                'Now we walk each VehicleMileageRet and get the values.
                For i As Integer = 0 To responseNodeList2.Count - 1
                    ' Cancel is honoured between records; records already appended stay in the
                    ' list.
                    If gCancel Then Return
                    Dim gResponseNode2 As XmlNode = responseNodeList2.Item(i)
                    WalkVehicleMileageRet(gResponseNode2, _vehicleMileageList)
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing VehicleMileage Table." & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "WalkVehicleMileageQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies one VehicleMileageRet into a new VehicleMileage and appends it. Absent elements leave
    ''' their property untouched, and the writers treat a property equal to "" as missing. Numbers
    ''' stay as text until they are written, while times and dates go through DateTimeFromQBToDB. UserData is
    ''' never set here, and a failure drops only this record.
    ''' </summary>
    Private Sub WalkVehicleMileageRet(ByVal VehicleMileageRet As XmlNode, ByVal _vehicleMileageList As List(Of VehicleMileage))

        Try
            If gCancel Then Return
            ' A Nothing node adds no record.
            If VehicleMileageRet Is Nothing Then Exit Sub


            Dim vehicleMileage As New VehicleMileage

            'Make a new query on the next line to auto fill the variables.
            With vehicleMileage
                If VehicleMileageRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    .TxnID = VehicleMileageRet.SelectSingleNode("./TxnID").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = DateTimeFromQBToDB(VehicleMileageRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If VehicleMileageRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(VehicleMileageRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If VehicleMileageRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = VehicleMileageRet.SelectSingleNode("./EditSequence").InnerText
                End If
                ' Reference children are read only inside their parent element. A CustomerRef with
                ' FullName but no ListID leaves CustomerRef_ListID unset, so the Access, SQL
                ' Server and MySQL writers store NULL for it on update and leave the column out on
                ' insert.
                If VehicleMileageRet.SelectSingleNode("./VehicleRef") IsNot Nothing Then
                    If VehicleMileageRet.SelectSingleNode("./VehicleRef/ListID") IsNot Nothing Then
                        .VehicleRef_ListID = VehicleMileageRet.SelectSingleNode("./VehicleRef/ListID").InnerText
                    End If
                    If VehicleMileageRet.SelectSingleNode("./VehicleRef/FullName") IsNot Nothing Then
                        .VehicleRef_FullName = VehicleMileageRet.SelectSingleNode("./VehicleRef/FullName").InnerText
                    End If
                End If
                If VehicleMileageRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If VehicleMileageRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                        .CustomerRef_ListID = VehicleMileageRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If VehicleMileageRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                        .CustomerRef_FullName = VehicleMileageRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                If VehicleMileageRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                    If VehicleMileageRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                        .ItemRef_ListID = VehicleMileageRet.SelectSingleNode("./ItemRef/ListID").InnerText
                    End If
                    If VehicleMileageRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                        .ItemRef_FullName = VehicleMileageRet.SelectSingleNode("./ItemRef/FullName").InnerText
                    End If
                End If
                If VehicleMileageRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If VehicleMileageRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                        .ClassRef_ListID = VehicleMileageRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    If VehicleMileageRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                        .ClassRef_FullName = VehicleMileageRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If
                ' Trip dates go through the same conversion as the timestamps; the writers later
                ' pass them to Convert.ToDateTime, so the converted text must parse there.
                If VehicleMileageRet.SelectSingleNode("./TripStartDate") IsNot Nothing Then
                    .TripStartDate = DateTimeFromQBToDB(VehicleMileageRet.SelectSingleNode("./TripStartDate").InnerText)
                End If
                If VehicleMileageRet.SelectSingleNode("./TripEndDate") IsNot Nothing Then
                    .TripEndDate = DateTimeFromQBToDB(VehicleMileageRet.SelectSingleNode("./TripEndDate").InnerText)
                End If
                ' The raw element text is kept, so a value that Convert.ToDecimal cannot read
                ' fails its record at write time, not here.
                If VehicleMileageRet.SelectSingleNode("./OdometerStart") IsNot Nothing Then
                    .OdometerStart = VehicleMileageRet.SelectSingleNode("./OdometerStart").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./OdometerEnd") IsNot Nothing Then
                    .OdometerEnd = VehicleMileageRet.SelectSingleNode("./OdometerEnd").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./TotalMiles") IsNot Nothing Then
                    .TotalMiles = VehicleMileageRet.SelectSingleNode("./TotalMiles").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./Notes") IsNot Nothing Then
                    .Notes = VehicleMileageRet.SelectSingleNode("./Notes").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then
                    .BillableStatus = VehicleMileageRet.SelectSingleNode("./BillableStatus").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./StandardMileageRate") IsNot Nothing Then
                    .StandardMileageRate = VehicleMileageRet.SelectSingleNode("./StandardMileageRate").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./StandardMileageTotalAmount") IsNot Nothing Then
                    .StandardMileageTotalAmount = VehicleMileageRet.SelectSingleNode("./StandardMileageTotalAmount").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./BillableRate") IsNot Nothing Then
                    .BillableRate = VehicleMileageRet.SelectSingleNode("./BillableRate").InnerText
                End If
                If VehicleMileageRet.SelectSingleNode("./BillableAmount") IsNot Nothing Then
                    .BillableAmount = VehicleMileageRet.SelectSingleNode("./BillableAmount").InnerText
                End If
            End With
            ' The record is appended only after every field is read, so an exception partway
            ' through adds nothing for this element.
            _vehicleMileageList.Add(vehicleMileage)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            Call NewError(TableNameQB, "WalkVehicleMileageRet", ex.Message, "")
        End Try

    End Sub
#End Region

#End Region
End Class
