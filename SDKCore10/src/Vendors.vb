' Loads QuickBooks vendor records and writes them to a database table, or fetches only vendor full
' names. Each path reads shared module state (gRetCount, gResponse, gStatusCode, gStatusMessage)
' right after each request call, and checks gCancel between steps, raising CancelEvent when it is
' set. Populate picks one of three paths: date-range chunks when the task sets a chunk size, a
' paged iterator when the record count exceeds the per-query amount, or a single request
' otherwise. In the multithreaded path, GetRecordsFromQb runs on its own thread and passes parsed
' batches through a locked queue to PopulateBlockMultiThreat, which sends each batch to the
' database.
Option Strict Off
Option Explicit On
Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports System.Threading
Partial Public Class Vendors

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler ' for Flattening
    Public Event ChildRecordEvent As ChildRecordEventEventHandler 'for Flattening
    ''' <summary>
    ''' Holds the batch currently being parsed or sent; every operation below replaces it with a new
    ''' list first, so it never carries records over from an earlier run.
    ''' </summary>
    Public vendorList As List(Of Vendor) = New List(Of Vendor)
    Public vendorListToUpd As New List(Of Vendor)
    ''' <summary>
    ''' Running total of records the reader thread has pulled from QuickBooks, compared against
    ''' gtotalRecord to decide when paging stops.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' TableNameQB names the entity in QuickBooks requests and errors, while TableNameDB names the
    ''' database table that is created, cleared or written.
    ''' </summary>
    Public Const TableNameQB As String = "Vendor"
    Public Const TableNameDB As String = "vendor"
    Public Const EnumTableName As qbTableName = qbTableName.Vendor

    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' The reader thread pushes each raw response here, then peeks at it for tracing and dequeues
    ''' it for parsing.
    ''' </summary>
    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the reader thread and the sending loop; both sides lock on this queue, and
    ''' each entry is one parsed page of vendors.
    ''' </summary>
    Private mVendorParsedQueue As Queue(Of List(Of Vendor)) = New Queue(Of List(Of Vendor))

    ''' <summary>
    ''' Returns vendors carrying only FullName, or an empty list on cancel, an empty response, a
    ''' failed status or an exception. The result is also left in the public vendorList field.
    ''' </summary>
    Public Function GetVendorsNameFromQB() As List(Of Vendor)
        Dim VendorFieldList As List(Of String) = New List(Of String)
        Try
            vendorList = New List(Of Vendor)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return vendorList
            End If

            'send request for the record count first
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            ' A count of "0" skips every request and falls through to the status-message checks at
            ' the end.
            If gRetCount = "0" Then 'no need to populate
            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Vendors name...")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return vendorList
                End If
                VendorFieldList.Add("FullName")

                ' The "IncludeRetElement" tag with only "FullName" limits the response to that one
                ' field, so the walk fills names only.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", VendorFieldList)

                RaiseEvent StatusEvent("QuickBooks Queried: Vendors name retrieved")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return vendorList
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return vendorList
                End If

                GetAttributes(TableNameQB)
                ' Status "-1" returns a new empty list instead of vendorList, which has not been
                ' filled at this point anyway.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return New List(Of Vendor)
                Else
                    If gStatusCode = "0" Then
                        WalkVendorQueryRs(vendorList, "", False, False)
                        Return vendorList
                    End If
                End If
            End If
            ' A query that finds no vendors is logged as a warning, not an error, and still
            ' returns the empty list.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return vendorList
            End If
            glog.LogEntry(gError, "Error GetVendorsNameFromQB  Vendor   Table. " & gStatusMessage, gMyName, False)
            Return vendorList

        Catch ex As Exception
            glog.LogEntry(gError, "Error GetVendorsNameFromQB Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetVendorsNameFromQB", ex.Message, "")
            Return vendorList
        End Try
    End Function

    'Returns:  
    'True = Table populate wiithout errors 
    'False = Errors occured during table populate process 
    Public Function Populate() As Boolean
        'Purpose:   Populate Vendors table 
        'Accepts:   na
        Try
            glog.LogEntry(gInfo, "Populating Vendor Table.", gMyName, False)
            'Tell the user what is going on 
            RaiseEvent StatusEvent("Populating Vendor Table.")
            ' Resets the shared sent counter before any path starts sending, because progress
            ' reporting reads it.
            gRecordSent = 0
            vendorList = New List(Of Vendor)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' in a chunk
            If gTask.NumberOfDayInChunk > 0 Then
                If PopulateBlockDateInChunk() = True Then
                    Return True
                Else : Return False
                End If
            End If
            'send request for the record count Generat
            GetRecordCount(TableNameQB, EnumTableName)

            If gRetCount = "0" Then 'no need to populate
            Else
                'If record is more 
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading = True Then
                            Return CBool(PopulateBlockMultiThreat())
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

                'Send the Query to QuickBooks 
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response means the request failed, so the reason is read from
                ' gStatusMessage and the run returns False.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Only status "0" reaches the database; any other code except "-1" falls through
                ' to the message checks below.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkVendorQueryRs(vendorList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' With "del" on a table that has no records, it is either recreated from
                    ' scratch or has its rows deleted. Any other setting leaves the existing rows
                    ' and appends to them.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        ' table just deleted so re-create it and no need to check any records in it 
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    Else
                        If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If
                    End If

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is reset to the parsed count so that progress during sending
                    ' counts against what actually came back.
                    gtotalRecord = vendorList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(vendorList)
                    Return True
                End If
            End If
            ' Both messages return True. Only cancel, an empty response, status "-1", a missing
            ' database connection or an exception make Populate report failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Vendor Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try

    End Function
    ' populate block date in chunk
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The table is prepared and the connection opened once, before the loop, so every
            ' chunk writes into the same table.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                ' table just deleted so re-create it and no need to check any records in it 
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Vendor Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim currentDate As String = ""
            Dim NumberOfChunk As Long = gTask.NumberOfDayInChunk
            Dim dataMacro As qbReportDateMacro = gTask.DateMacro
            Dim startDate As String = gTask.FromDate
            Dim endDate As String = gTask.ToDate
            ' Find the startRange and the Endrange
            If dataMacro <> qbReportDateMacro.All And dataMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(dataMacro, startDate, endDate)
            End If
            ' start the chunk loop
            Do
                vendorList = New List(Of Vendor)
                gResponse = ""

                ' The chunk end is startDate plus NumberOfChunk days, so each window spans
                ' NumberOfChunk+1 days inclusive. With 7, the first window ends seven days after
                ' the start and the next begins one day after that end.
                currentDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, NumberOfChunk, CDate(startDate)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' send custom daterange request
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, startDate, currentDate, endDate)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkVendorQueryRs(vendorList, "", False, False)

                    ' gtotalRecord is set from the shared added and updated row counts only when
                    ' this chunk returned vendors, so empty chunks leave it unchanged.
                    If vendorList.Count > 0 Then
                        gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    End If
                    SendResponseToDatabase(vendorList)
                End If

                ' Stops once a chunk end reaches or passes endDate. The last chunk's query stops
                ' at endDate.
                If CDate(currentDate) >= CDate(endDate) Then
                    Return True
                Else : startDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, CDate(currentDate)).ToString)

                End If

            Loop
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkVendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True once every batch has been sent, and False on cancel, a missing connection or an
    ''' exception. There is no declared return type, so the result is converted with CBool in
    ''' Populate.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' this function is used to populate a table whose records come back in several nodes
        ' Each request call a cycle and inside each cycle
        ' a separated thread is called to get the record form QB
        ' and we come back to the function which call another thread  to
        ' send data to database this done in "SendResponseToDatabase"
        Dim returnedIteratorID As String = ""
        ' Seeded from the count parsed in Populate and reduced by one page size per batch sent.
        ' For example, 1700 with 500 per query drops to 200 after three batches and to -300 after
        ' the fourth.
        Dim RemainingNumberOfRecord As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mVendorParsedQueue = New Queue(Of List(Of Vendor))
            mRecordCount = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                ' table just deleted so re-create it and no need to check any records in it 
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
            End If
            ' The reader starts before the connection is opened, so fetching from QuickBooks
            ' overlaps with connecting to the database.
            Dim getRecordThread As Thread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            getRecordThread.Start()
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            Do
                If gCancel Then
                    ' Aborting stops the reader mid-request; GetRecordsFromQb catches the abort
                    ' and exits quietly.
                    getRecordThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Once the reader thread has ended and its last batch is taken, the loop ends.
                If Not getRecordThread.IsAlive AndAlso mVendorParsedQueue.Count = 0 Then Exit Do
                ' if no record in the collection, just wait
                If mVendorParsedQueue.Count = 0 Then
                    ' Inside a Do...Loop While, Continue Do jumps to the loop condition, so the
                    ' loop polls again without sleeping until a batch arrives or the reader ends.
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    getRecordThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' start sending data to database
                RemainingNumberOfRecord = RemainingNumberOfRecord - gTask.AmountRecordsPerQuery
                ' The dequeue is locked because the reader thread enqueues into the same queue at
                ' the same time.
                SyncLock mVendorParsedQueue
                    vendorList = mVendorParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(vendorList)
                ' A new list is assigned so the batch just sent is not reused by the next pass.
                vendorList = New List(Of Vendor)
            Loop While (RemainingNumberOfRecord > 0) OrElse getRecordThread.IsAlive OrElse mVendorParsedQueue.Count > 0

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread: it fetches the first page, then keeps pulling pages through the
    ''' iterator until the running count reaches the total or a page comes back empty. Each parsed
    ''' page goes onto the shared queue.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim inlList As List(Of Vendor) = New List(Of Vendor)
        Try
            ' this sub is used to call qb function to get record or data from QB
            ' and parse them

            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' Every response passes through the response queue: it is enqueued, peeked for
            ' tracing, then dequeued for parsing.
            mResponseQueue.Enqueue(gResponse)

            ' The first response fixes the total: records returned plus those the iterator still
            ' holds. For example, 500 returned and 1200 remaining gives 1700, so the loop below
            ' runs until mRecordCount reaches 1700, or until a page comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Counts only what this first page returned; later pages add to it.
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkVendorQueryRs(inlList, mResponseQueue.Dequeue, False, False)

            ' Locked because PopulateBlockMultiThreat dequeues from the same queue on the calling
            ' thread.
            SyncLock mVendorParsedQueue
                mVendorParsedQueue.Enqueue(inlList)
            End SyncLock

            inlList = New List(Of Vendor)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If
                ' Waits while more than ten raw responses are queued before requesting the next
                ' page.
                While (mResponseQueue.Count > 10)
                    Thread.Sleep(100)
                End While
                ' Follow-up pages pass False and the current gIteratorID, while the first call
                ' passed True and an empty ID.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                inlList = New List(Of Vendor)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkVendorQueryRs(inlList, mResponseQueue.Dequeue, False, False)
                SyncLock mVendorParsedQueue
                    mVendorParsedQueue.Enqueue(inlList)
                End SyncLock
                ' A page with zero records ends the loop even if mRecordCount is still below
                ' gtotalRecord. For example, 1500 of 1700 followed by an empty page stops at 1500.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As ThreadAbortException

            ' Abort comes from the cancel path in PopulateBlockMultiThreat, so it is not logged as
            ' an error.
            Exit Sub

        Catch ex As Exception
            ' Message text is also checked because an abort can surface as a general exception.
            ' Any error that is neither an abort nor a cancel is logged, and the thread then ends,
            ' which lets the sending loop exit once the queue is empty.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

End Class
