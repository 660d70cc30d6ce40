' Loads ARRefundCreditCard records from QuickBooks into a database table, choosing one of four
' paths in Populate: a date-chunked loop when the task sets NumberOfDayInChunk, one request when
' the record count fits in a single query, a sequential block fetch, or a two-thread fetch where a
' reader thread queues parsed batches that the calling thread writes. Each path starts a fresh
' aRRefundCreditCardList. When append mode is "del" and the table has no records, it recreates or
' clears the target table, then opens the connection and hands parsed lists to
' SendResponseToDatabase. Results pass between steps through globals such as gResponse,
' gStatusCode, gRetCount and gtotalRecord, so each query helper must run before the checks that
' read them. gCancel is checked between steps, and most checks raise CancelEvent and stop.
Imports Enumerations
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports LSSchedulerServerController

Partial Public Class ARRefundCreditCards
    ''' <summary>
    ''' Holds the records parsed from the current response; it is replaced with a new list before
    ''' each query or batch, so records from one batch never reach the next write.
    ''' </summary>
    Public aRRefundCreditCardList As New List(Of ARRefundCreditCard)
    Public aRRefundCreditCardListToUpd As New List(Of ARRefundCreditCard)
#Region "Declaration"
    ''' <summary>
    ''' TableNameQB is used for QuickBooks requests, tracing and log text, while the lowercase
    ''' TableNameDB is used for the table operations CreateTable and DeleteRecordFromDB.
    ''' </summary>
    Public Const TableNameQB As String = "ARRefundCreditCard"
    Public Const TableNameDB As String = "arrefundcreditcard"
    Public Const EnumTableName As qbTableName = Enumerations.qbTableName.ARRefundCreditCard
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    Public Const RefreshAllows As Boolean = True
#End Region


#Region "Events"
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler
#End Region
#Region "Populate"
    ''' <summary>
    ''' Returns False on cancel, an empty response, status code -1, no database connection or an
    ''' exception. It returns True on success and also when the count is "0" or the status code is
    ''' neither 0 nor -1, where it only logs a warning.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " + TableNameQB + " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " + TableNameQB + " Table.")

            gRecordSent = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then RaiseEvent CancelEvent() : Return False
            ' Chunking by date takes precedence, so no record count is requested when
            ' NumberOfDayInChunk is positive.
            If gTask.NumberOfDayInChunk > 0 Then
                Return PopulateBlockDateInChunk()

            End If

            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' TryParse writes the count into gtotalRecord. A count above AmountRecordsPerQuery
                ' goes to a block path, e.g. 2,500 at 1,000 per query, while 800, or a count that
                ' fails to parse, falls to the single-request branch below.
                If Integer.TryParse(gRetCount, gtotalRecord) AndAlso gtotalRecord > gTask.AmountRecordsPerQuery Then
                    If gPopulateMultiThreading Then
                        Return PopulateBlockMultiThreat()

                    Else
                        Return PopulateBlock()

                    End If
                Else
                    RaiseEvent StatusEvent("Querying QuickBooks")

                    If gCancel Then RaiseEvent CancelEvent() : Return False

                    SendRequestToQB(TableNameQB, EnumTableName)
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel Then RaiseEvent CancelEvent() : Return False

                    ' An empty response means the request produced nothing to parse; the reason is
                    ' taken from gStatusMessage.
                    If gResponse = "" Then
                        glog.LogEntry(gError, TableNameQB + ": " + gStatusMessage, gMyName, False)
                        Return False
                    End If

                    ' gStatusCode is read right after GetAttributes: -1 stops with False, 0
                    ' proceeds to parse and write, and any other code falls through to the warning
                    ' at the end.
                    GetAttributes(TableNameQB)
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, TableNameQB + ": " + gStatusMessage, gMyName, False)
                        Return False
                    End If

                    If gStatusCode = "0" Then
                        TracePopulateSave(TableNameQB, "")
                        WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                        RaiseEvent StatusEvent("Sending records to database")

                        If gCancel Then RaiseEvent CancelEvent() : Return False

                        ' The table is only reset in "del" mode when gTableHasRecords is False:
                        ' rebuilt when creating from scratch, otherwise emptied. In any other mode
                        ' existing rows are kept.
                        If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If

                        If OpenDatabaseConnection() = False Then
                            glog.LogEntry(gError, "Error Populating " + TableNameQB + " Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent() : Return False
                        End If

                        ' The total is reset to the parsed list's size, so progress for this write
                        ' is measured against the records actually parsed.
                        gtotalRecord = aRRefundCreditCardList.Count
                        gRecordSent = 0

                        SendResponseToDatabase(aRRefundCreditCardList)
                        Return True
                    End If
                End If
            End If

            ' Exact match on this QuickBooks message is treated as an empty table rather than a
            ' failure, but both branches return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, TableNameQB + " is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate " + TableNameQB + " Table. " + gStatusMessage, gMyName, False)
                Return True
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating " + TableNameQB + "  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function


#End Region
#Region "PopulateBlockDateInChunk"
    ''' <summary>
    ''' Count of records read so far; set by the reader thread and reset at the start of the chunked
    ''' and multi-thread paths.
    ''' </summary>
    Dim mRecordCount As Integer = 0
    ''' <summary>
    ''' Splits the task's date range into consecutive windows and queries and writes each in turn.
    ''' The table reset and connection happen once, before the loop, so every chunk writes into the
    ''' same prepared table.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating " + TableNameQB + " Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating " + TableNameQB + " Table. NO database connection.", "")
                RaiseEvent CancelEvent() : Return False
            End If

            Dim todate As String = ""
            Dim NumberOfDayPlus As Long = gTask.NumberOfDayInChunk
            Dim DateMacro As Enumerations.qbReportDateMacro = gTask.DateMacro
            Dim fromDate As String = gTask.FromDate
            Dim endDate As String = gTask.ToDate
            ' All and Custom keep the task's own FromDate and ToDate. Any other macro is turned into
            ' a date range here.
            If DateMacro <> qbReportDateMacro.All And DateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(DateMacro, fromDate, endDate)
            End If

            Do While (True)
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                gResponse = ""
                ' Each window ends NumberOfDayInChunk days after its start, e.g. from 1/1 with 7
                ' gives 1/8, and the next window starts 1/9, so each covers eight calendar days
                ' with no overlap.
                todate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, NumberOfDayPlus, Date.Parse(fromDate)).ToString())

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, fromDate, todate, endDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                GetAttributes(TableNameQB)
                ' Status -1 ends the whole run with False, even when earlier chunks were already
                ' written.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, TableNameQB + ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Other non-zero codes skip this chunk's write but the loop still advances to the
                ' next window.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)

                    If aRRefundCreditCardList.Count > 0 Then
                        ' Here the progress total counts rows already added or updated, not the
                        ' size of this chunk's list, and is left unchanged for an empty chunk.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If

                    SendResponseToDatabase(aRRefundCreditCardList)
                End If
                ' The loop ends once a chunk's end date reaches or passes ToDate. The last
                ' chunk's query stops at ToDate.
                If Date.Compare(Date.Parse(todate), Date.Parse(endDate)) >= 0 Then
                    Return True
                End If
                ' The next window starts the day after this one ended, so no date is queried
                ' twice.
                fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(todate)).ToString())
            Loop

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In Chunk" + TableNameQB + "  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try

    End Function
#End Region
#Region "PopulateBlockMultiThreat"
    ''' <summary>
    ''' mResponseQueue holds raw response strings and is only touched by the reader thread; the
    ''' parsed-list queue is shared with the calling thread and is locked on itself for every
    ''' enqueue and dequeue.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    Dim mARRefundCreditCardParsedQueue As New Queue(Of List(Of ARRefundCreditCard))

    ''' <summary>
    ''' TotalRecord starts at the count known before the reader thread runs and drops by
    ''' AmountRecordsPerQuery for each batch taken off the queue. The loop stops once it reaches
    ''' zero or below and the reader thread has ended with nothing left queued. For example, 2,500 records at 1,000 per query gives 2500, 1500, 500, then
    ''' -500, so three batches are written.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        'So here's the thing. If your copy is out of date and you have a lot of data
        'to fetch, it is advisable to not use multi threading. You'll end up over loading
        'Quickbooks
        Dim TotalRecord = gtotalRecord
        ' TotalRecord is copied before the reader starts because the reader overwrites
        ' gtotalRecord with its own returned-plus-remaining count.
        Try

            ' Fresh queues per run keep batches from an earlier run from being written again.
            mResponseQueue = New Queue(Of String)
            mARRefundCreditCardParsedQueue = New Queue(Of List(Of ARRefundCreditCard))
            mRecordCount = 0

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then RaiseEvent CancelEvent() : Return False
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            Dim GetRecordsFromQBThread As Threading.Thread

            'The below thread starts and gets the response strings
            'from QuickBooks Desktop and stores those strings in 1
            'of the 2 Thread Safe Queues. These strings are then parsed
            ' and the resulting List of Objects are stored in the second
            'Thread Safe Queue

            GetRecordsFromQBThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            ' The reader starts before the connection opens, so the first QuickBooks request
            ' overlaps connection setup.
            GetRecordsFromQBThread.Start()
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating " + TableNameQB + " Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent() : Return False
            End If
            'This thread starts and checks the second Thread Safe Queue for data
            'If the queue has data, the data is taken off the queue and sent to
            'the Database.
            'Once all the records have been sent to either Quickbooks or the
            'Database, the procedure ends.
            Do
                ' Aborting the reader raises an exception in it that its catch recognizes by
                ' message and ignores.
                If gCancel Then GetRecordsFromQBThread.Abort() : RaiseEvent CancelEvent() : Return False
                ' Once the reader thread has ended and its last batch is taken, the loop ends.
                If Not GetRecordsFromQBThread.IsAlive AndAlso mARRefundCreditCardParsedQueue.Count = 0 Then Exit Do
                ' The loop polls without sleeping until the reader queues a batch.
                If mARRefundCreditCardParsedQueue.Count = 0 Then
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then GetRecordsFromQBThread.Abort() : RaiseEvent CancelEvent() : Return False

                ' TotalRecord drops by the full per-query amount per batch taken, whatever the
                ' batch's actual size.
                TotalRecord -= gTask.AmountRecordsPerQuery
                SyncLock mARRefundCreditCardParsedQueue
                    aRRefundCreditCardList = mARRefundCreditCardParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(aRRefundCreditCardList)
                ' A new list is assigned so the next iteration does not reuse the list just
                ' written.
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            Loop While TotalRecord > 0 OrElse GetRecordsFromQBThread.IsAlive OrElse mARRefundCreditCardParsedQueue.Count > 0

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat " + TableNameQB + "  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread: the first call starts the QuickBooks iterator, and later calls
    ''' pass gIteratorID to continue it. Each response is queued, traced, parsed and handed to the
    ''' writer as one list.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim aRRefundCreditCardList As New List(Of ARRefundCreditCard)
        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)

            ' Sets the shared target from the first response and counts that response's records as
            ' read.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek before Dequeue so the trace saves the same string that is then parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, mResponseQueue.Dequeue, False)
            SyncLock mARRefundCreditCardParsedQueue
                mARRefundCreditCardParsedQueue.Enqueue(aRRefundCreditCardList)
            End SyncLock

            aRRefundCreditCardList = New List(Of ARRefundCreditCard)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return
            ' The reader keeps fetching until the records read reach the first batch's count plus
            ' the remaining count, or a batch comes back empty. For example, 1,000 returned with
            ' 1,500 remaining gives a target of 2,500.
            While mRecordCount < gtotalRecord
                If gCancel Then Return
                ' Waits in 100 ms steps while more than ten raw responses are queued before
                ' requesting another.
                While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, mResponseQueue.Dequeue, False)
                SyncLock mARRefundCreditCardParsedQueue
                    mARRefundCreditCardParsedQueue.Enqueue(aRRefundCreditCardList)
                End SyncLock
                ' A batch returning zero records ends reading even when the count is still short
                ' of the target.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While

            End While

        Catch ex As Exception
            ' A thread abort or cancel ends the reader without logging; any other exception is
            ' logged and recorded through NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Return

            glog.LogEntry(gError, "ErrorGetRecordsFromQb " + TableNameQB + "  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
