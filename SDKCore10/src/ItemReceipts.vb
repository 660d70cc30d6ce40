' Loads ItemReceipt records from QuickBooks into the itemreceipt database table. Populate picks
' one of four paths: date windows when the task sets days per chunk, a threaded reader and writer
' when the record count exceeds the per-query amount and multithreading is on, PopulateBlock for
' other large counts, or a single query. Each path reads the results left in shared globals
' (gResponse, gStatusCode, gStatusMessage, gRetCount), parses them with WalkItemReceiptQueryRs
' into a list and hands that list to SendResponseToDatabase. In the threaded path,
' GetRecordsFromQb fills mItemReceiptParsedQueue on a second thread while PopulateBlockMultiThreat
' drains it, and the queue's own lock guards each enqueue and dequeue. Every path checks gCancel
' between steps and raises CancelEvent to stop.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports Enumerations
Imports System.Threading
#End Region

Partial Public Class ItemReceipts

    ''' <summary>
    ''' Working list that each populate path replaces with a new list before parsing, so records
    ''' from one query are not written again with the next.
    ''' </summary>
    Public itemReceiptList As List(Of ItemReceipt) = New List(Of ItemReceipt)
    Public itemReceiptListToUpd As List(Of ItemReceipt) = New List(Of ItemReceipt)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests, traces and error records, while
    ''' TableNameDB names the database table that is created, cleared and written.
    ''' </summary>
    Public Const TableNameQB As String = "ItemReceipt"
    Public Const TableNameDB As String = "itemreceipt"
    Public Const EnumTableName As Enumerations.qbTableName = qbTableName.ItemReceipt
    Public Const InsertAllows As Boolean = True, UpdateAllows As Boolean = True, DeleteAllows As Boolean = True, FullPopulate As Boolean = True, RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records received from the iterator; the reader thread stops asking for
    ''' pages once it reaches gtotalRecord.
    ''' </summary>
    Private mRecordCount As Integer = 0

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

#Region "Populate"

    ''' <summary>
    ''' Raw response strings from QuickBooks, with parsed batches waiting to be written below; the
    ''' parsed queue is shared by the reader thread and the writer loop and is locked on itself.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    Private mItemReceiptParsedQueue As Queue(Of List(Of ItemReceipt)) = New Queue(Of List(Of ItemReceipt))

    ''' <summary>
    ''' Returns False on cancel, an empty response, status -1, a missing database connection or an
    ''' exception. Returns True when records were written, and also after logging a warning when
    ''' QuickBooks reports no match or any other status.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ItemReceipt Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating ItemReceipt Table.")

            gRecordSent = 0
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' Date windows take priority: when days per chunk is set, the record count is never
            ' queried.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()
            Else
                GetRecordCount(TableNameQB, EnumTableName)
                ' A count of "0" skips querying and falls through to the warning at the end. An
                ' unparsable count, or one within a single query's amount, runs the single query
                ' below; for example 800 records at 1000 per query use one query, while 2500 use a
                ' block path.
                If gRetCount <> "0" Then

                    If Integer.TryParse(gRetCount, gtotalRecord) Then
                        If gtotalRecord > gTask.AmountRecordsPerQuery Then
                            'run this with the populateBlock function
                            If gPopulateMultiThreading Then
                                Return PopulateBlockMultiThreat()
                            Else
                                Return PopulateBlock()
                            End If
                        End If
                    End If

                    RaiseEvent StatusEvent("Querying QuickBooks")
                    If gCancel Then RaiseEvent CancelEvent() : Return False
                    SendRequestToQB(TableNameQB, EnumTableName)
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel Then RaiseEvent CancelEvent() : Return False

                    ' An empty response means the request failed, and the reason is read from
                    ' gStatusMessage.
                    If gResponse = "" Then
                        glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                        Return False
                    End If

                    ' GetAttributes sets gStatusCode and gStatusMessage from the response; a code
                    ' other than -1 or 0 writes nothing and reaches the warning below.
                    GetAttributes(TableNameQB)

                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                        Return False
                    ElseIf gStatusCode = "0" Then 'continue 
                        TracePopulateSave(TableNameQB, "")
                        WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then RaiseEvent CancelEvent() : Return False

                        ' The table is prepared only when gAppendData is "del" and the table had
                        ' no records: it is recreated when building from scratch, otherwise its
                        ' rows are deleted. "And" evaluates every operand here.
                        If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If

                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent() : Return False
                        End If
                        ' Progress counters are reset so the counts kept by SendResponseToDatabase
                        ' refer to this list alone.
                        gtotalRecord = itemReceiptList.Count
                        gRecordSent = 0
                        SendResponseToDatabase(itemReceiptList)
                        Return True
                    End If

                End If
            End If

            ' This exact message separates an empty or unsupported table from other failures; both
            ' are logged as warnings and return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate ItemReceipt Table. " & gStatusMessage, gMyName, False)
                Return True
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each window runs from fromDate to fromDate plus NumberOfDayInChunk days, and the next window
    ''' starts the day after. With 6 days in a chunk that gives days 1 to 7, then 8 to 14. The last
    ''' window's query stops at the end date.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        ' Table preparation and opening the connection happen once, before the loop, so every
        ' window writes into the same prepared table.
        Try
            gRecordSent = 0
            mRecordCount = 0
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating ItemReceipt Table. NO database connection.", "")
                RaiseEvent CancelEvent() : Return False
            End If

            Dim todate As String = ""
            Dim numberOfDaysInChunk As Long = gTask.NumberOfDayInChunk
            Dim reportDateMacro As qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim tDate As String = gTask.ToDate

            ' Any macro except All and Custom is converted into a from/to range. For those
            ' two, the task's own dates are used.
            If reportDateMacro <> qbReportDateMacro.All And reportDateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(reportDateMacro, fromDate, tDate)
            End If

            While True

                ' Each window starts with a new list and a cleared gResponse, so nothing from the
                ' previous window carries over.
                itemReceiptList = New List(Of ItemReceipt)
                gResponse = ""
                ' todate is fromDate plus the chunk size; tDate is also passed to the request as
                ' the overall end.
                todate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, numberOfDaysInChunk, Date.Parse(fromDate)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then RaiseEvent CancelEvent() : Return False
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, fromDate, todate, tDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                GetAttributes(TableNameQB)

                ' Status -1 stops the whole run with False; any other non-zero code writes nothing
                ' for this window and moves on to the next.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then 'continue 
                    TracePopulateSave(TableNameQB, "")
                    WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                    ' gtotalRecord takes the rows added and updated so far, but only when this
                    ' window returned records.
                    If itemReceiptList.Count > 0 Then gtotalRecord = GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated
                    SendResponseToDatabase(itemReceiptList)
                End If

                ' From day 1 to day 10 with 6 days per chunk, the second window ends on day 14,
                ' which is past day 10, so the method returns after two queries. A date that
                ' cannot be parsed throws and is handled by the catch below.
                If Date.Parse(todate) >= Date.Parse(tDate) Then
                    Return True
                Else
                    fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(todate)).ToString)
                End If
            End While
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    Private Function PopulateBlockMultiThreat()
        ' The total is copied before the reader thread starts because GetRecordsFromQb overwrites
        ' gtotalRecord. This copy drops by one per-query amount for each batch written.
        Dim totalRecordInDb As Integer = gtotalRecord
        Try
            ' New queues and counters mean no batches from an earlier run are written.
            mResponseQueue = New Queue(Of String)
            mItemReceiptParsedQueue = New Queue(Of List(Of ItemReceipt))
            mRecordCount = 0
            itemReceiptList = New List(Of ItemReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The reader thread starts before the database connection opens, so QuickBooks is
            ' queried while the connection is being set up.
            Dim getRecordThread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            getRecordThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent() : Return False
            End If

            ' The loop polls the queue and goes straight round again when it is empty; on cancel
            ' it aborts the reader thread before raising CancelEvent.
            Do Until False
                If gCancel Then getRecordThread.Abort() : RaiseEvent CancelEvent() : Return False
                ' Once the reader thread has ended and its last batch is taken, the loop ends.
                If Not getRecordThread.IsAlive AndAlso mItemReceiptParsedQueue.Count = 0 Then Exit Do
                If mItemReceiptParsedQueue.Count = 0 Then
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then getRecordThread.Abort() : RaiseEvent CancelEvent() : Return False
                ' Worked example: with 2500 records and 1000 per query, this runs 2500 to 1500 to
                ' 500 to -500, so three batches are written.
                totalRecordInDb -= gTask.AmountRecordsPerQuery
                ' Dequeue happens under the same lock that the reader takes for each Enqueue.
                SyncLock mItemReceiptParsedQueue
                    itemReceiptList = mItemReceiptParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(itemReceiptList)
                itemReceiptList = New List(Of ItemReceipt)
                ' This second exit check runs after each write and ends the loop once the
                ' countdown reaches zero, the reader has finished and nothing is queued.
                If totalRecordInDb <= 0 AndAlso Not getRecordThread.IsAlive AndAlso mItemReceiptParsedQueue.Count = 0 Then Exit Do
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first call starts a QuickBooks iterator. Later calls continue it through gIteratorID
    ''' until the running count reaches the total or a page comes back empty.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        ' tempList is replaced after each enqueue, so the writer alone holds each list it is
        ' given.
        Dim tempList As List(Of ItemReceipt) = New List(Of ItemReceipt)
        Try
            'Get all records from quickbooks and put records in the queue.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The total is this page plus the count the iterator reports as remaining, so a page
            ' of 1000 with 1500 remaining gives 2500. Integer.Parse throws on a non-numeric count,
            ' which ends the thread through the catch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemReceiptQueryRs(tempList, mResponseQueue.Dequeue, False, False)
            SyncLock mItemReceiptParsedQueue
                mItemReceiptParsedQueue.Enqueue(tempList)
            End SyncLock
            tempList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then Exit Sub

            ' mRecordCount grows by each page's count; with 2500 in all and pages of 1000 the loop
            ' fetches two more pages after the first.
            While mRecordCount < gtotalRecord
                If gCancel Then Exit Sub
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tempList = New List(Of ItemReceipt)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemReceiptQueryRs(tempList, mResponseQueue.Dequeue, False, False)
                SyncLock mItemReceiptParsedQueue
                    mItemReceiptParsedQueue.Enqueue(tempList)
                End SyncLock
                mRecordCount += Integer.Parse(gRetCount)
                ' A page with no records ends the loop even when the count is short of the total,
                ' so the thread can finish and the writer loop can exit.
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' The abort raised by the writer's cancel, or any error after cancel, ends the thread
            ' silently. Other errors are logged and recorded, and the writer then exits once the
            ' queue is empty.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
