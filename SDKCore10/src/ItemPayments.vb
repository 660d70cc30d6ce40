' Copies item payment records from QuickBooks into a database table, and can also fetch only their
' names. Populate chooses one of four paths: date-windowed chunks, paged fetching on a background
' thread, paged fetching on the caller's thread, or a single request. Every path talks to the rest
' of the program through shared globals. Each request sets gResponse, gStatusCode, gStatusMessage
' and the count fields, and this code reads them right after the call. gCancel is polled between
' steps, and a set flag raises CancelEvent.
Imports Enumerations
Imports System.Threading

Partial Public Class ItemPayments
    ''' <summary>
    ''' The working list that WalkItemPaymentQueryRs fills and SendResponseToDatabase writes out.
    ''' Every entry point replaces it with a new list, so rows from an earlier run are never sent
    ''' again.
    ''' </summary>
    Public itemPaymentList As New List(Of ItemPayment)
    Public itemPaymentListToUpd As New List(Of ItemPayment)

    ''' <summary>
    ''' The QuickBooks name goes to the request and parse helpers. The database name below goes to
    ''' CreateTable and DeleteRecordFromDB.
    ''' </summary>
    Public Const TableNameQB As String = "ItemPayment"
    Public Const TableNameDB As String = "itempayment"
    Public Const EnumTableName As qbTableName = qbTableName.ItemPayment
    Public Const FullPopulate As Boolean = True
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Count of records fetched so far by GetRecordsFromQb. Paging stops once it reaches
    ''' gtotalRecord. The block paths reset it before they start.
    ''' </summary>
    Private mRecordCount As Integer = 0

#Region "Event"
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
#End Region
#Region "Property"
    ''' <summary>
    ''' Raw responses waiting to be parsed, filled and drained on the fetch thread.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed pages handed from the fetch thread to the loop in PopulateBlockMultiThreat. Both
    ''' sides lock this queue around Enqueue and Dequeue.
    ''' </summary>
    Private mItemPaymentParsedQueue As New Queue(Of List(Of ItemPayment))
#End Region
#Region "Methods"
    ''' <summary>
    ''' Asks only for the Name element of each record. Every exit, including cancel and failure,
    ''' returns a list rather than Nothing, so callers can iterate the result directly.
    ''' </summary>
    Public Function GetItemPaymentsNameFromQB() As List(Of ItemPayment)
        Dim nameList As New List(Of String)
        Try
            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return itemPaymentList
            End If
            ' A count of "0" skips the query and goes straight to the empty-table message check
            ' below.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Payments name...")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return itemPaymentList
                End If

                nameList.Add("Name")
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", nameList)

                RaiseEvent StatusEvent("QuickBooks Queried: Item Payments name retrieved")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return itemPaymentList
                End If

                ' An empty response means the request itself failed, and gStatusMessage carries
                ' the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return itemPaymentList
                End If

                GetAttributes(TableNameQB)

                ' A status code other than "0" or "-1" falls through to the message checks after
                ' this block.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return New List(Of ItemPayment)
                End If

                If gStatusCode = "0" Then
                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                    Return itemPaymentList
                End If
            End If
            'This is not an error
            'Based on different version of QB, this table can be empty
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemPaymentList
            End If

            ' Reached when the count is "0" or the status code is neither "0" nor "-1", with any
            ' message other than "no match". The problem is logged, and the caller still gets the
            ' empty list.
            glog.LogEntry(gError, "Error GetItemPaymentsNameFromQB  ItemPayment " + "  Table. " & gStatusMessage, gMyName, False)
            Return itemPaymentList
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemPaymentsNameFromQB ItemPayment " + " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error GetItemPaymentsNameFromQB ", ex.Message, "")
            Return itemPaymentList
        End Try

    End Function

    ''' <summary>
    ''' Returns False only on cancel, request or status failure, a missing connection or an
    ''' exception. An empty table, or one that could not be populated, logs a warning and returns
    ''' True so the caller can carry on.
    ''' </summary>
    Public Function Populate() As Boolean

        Try
            glog.LogEntry(gInfo, "Populating ItemPayment Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating ItemPayment Table.")

            gRecordSent = 0

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Date chunking takes precedence and runs before any record count is requested.
            If gTask.NumberOfDayInChunk > 0 Then Return PopulateBlockDateInChunk()
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' Paging starts only when the count parses and exceeds the per-query limit. With a
                ' limit of 1000, a count of 2500 goes to a block path and a count of 800 goes to
                ' the single request below. A count that does not parse also takes the single
                ' request.
                If Integer.TryParse(gRetCount, gtotalRecord) = True Then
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

                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' In "del" mode an empty-flagged table is prepared before writing. It is
                    ' rebuilt when tables are created from scratch, and its rows are deleted
                    ' otherwise. The block paths repeat the same rule.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The connection is opened only after the data has been fetched and parsed.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The progress total is reset to the number of rows actually parsed, replacing
                    ' the count reported by QuickBooks.
                    gtotalRecord = itemPaymentList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemPaymentList)
                    Return True
                End If
            End If
            'This is not an error
            'Based on company setting, this table can be empty
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            ' Any other outcome is only a warning, which is why the result is still True.
            glog.LogEntry(gWarning, "Could not populate ItemPayment Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemPayment " + " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits the task's date range into consecutive windows and sends one custom-date-range
    ''' request per window. Each window's rows are written before the next window is requested. The
    ''' table is prepared and the connection opened once, before the loop.
    ''' </summary>
    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating ItemPayment Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim toDate As String = ""
            Dim NumberOfDayInChunk As Long = gTask.NumberOfDayInChunk
            Dim dateMacro = gTask.DateMacro
            Dim fromDate = gTask.FromDate
            Dim endDate = gTask.ToDate
            ' For a macro other than Custom, fromDate and endDate are passed to
            ' FromDataMacroToDateRange to derive the range from the macro. A Custom macro keeps
            ' the task's own dates.
            If dateMacro <> qbReportDateMacro.Custom And dateMacro <> qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(dateMacro, fromDate, endDate)
            End If
            Do
                ' The list and gResponse are cleared on each pass so a previous window's rows or
                ' response are not processed again.
                itemPaymentList = New List(Of ItemPayment)
                gResponse = ""
                ' Example: with fromDate on day 1 and NumberOfDayInChunk 29, toDate is day 30, so
                ' each window spans NumberOfDayInChunk + 1 days, inclusive.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, NumberOfDayInChunk, Date.Parse(fromDate)).ToString)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, fromDate, toDate, endDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetAttributes(TableNameQB)

                ' A "-1" status ends the whole run, but windows already written stay in the
                ' database.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Any other status, such as a window with no matching records, skips the write,
                ' and the loop still moves on to the next window.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                    If itemPaymentList.Count > 0 Then
                        ' When a window returned rows, the progress total becomes the running rows
                        ' added plus rows updated.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    SendResponseToDatabase(itemPaymentList)
                End If

                ' set the next fromdate
                If (Date.Parse(toDate) < Date.Parse(endDate)) Then
                    ' The next chunk starts the day after toDate, so neighbouring chunks never
                    ' share a boundary day. In the example above, the second chunk starts on
                    ' day 31. The last chunk's query stops at endDate.
                    fromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(toDate)).ToString)
                Else
                    ' The loop ends once a window's toDate is on or after endDate.
                    Return True
                End If
            Loop
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkItemPayment " + " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A producer and consumer pair. GetRecordsFromQb fetches and parses pages on a second thread.
    ''' This loop dequeues each parsed page and writes it to the database as it arrives.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim message As String = ""
        ' Starts at the count found in Populate and drops by the page size for each page written.
        ' Example: 2500 with 1000 per query gives 1500, 500, then -500.
        Dim totalRemainingRecord As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mItemPaymentParsedQueue = New Queue(Of List(Of ItemPayment))
            mRecordCount = 0
            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            Dim thdSendRequestToQb As System.Threading.Thread

            ' The fetch thread starts before the database connection is opened, so the first page
            ' can be fetched while the connection is being set up.
            thdSendRequestToQb = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            thdSendRequestToQb.Start()


            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            While True

                If gCancel = True Then
                    thdSendRequestToQb.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' This loop repeats without sleeping until the fetcher has queued a parsed
                ' page. gCancel is checked on every pass, so a cancel still ends the wait.
                ' Once the fetch thread has ended and its last page is taken, the loop ends.
                If Not thdSendRequestToQb.IsAlive AndAlso mItemPaymentParsedQueue.Count = 0 Then Exit While
                If mItemPaymentParsedQueue.Count = 0 Then
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    thdSendRequestToQb.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                totalRemainingRecord = totalRemainingRecord - gTask.AmountRecordsPerQuery

                ' Uses the same lock as the producer's Enqueue, so a page is never taken while it
                ' is being added.
                SyncLock mItemPaymentParsedQueue
                    itemPaymentList = mItemPaymentParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(itemPaymentList)
                itemPaymentList = New List(Of ItemPayment)
                ' Ends the loop right after the last page is written, without waiting for the
                ' check at the top of the next pass.
                If Not (totalRemainingRecord > 0) AndAlso Not thdSendRequestToQb.IsAlive AndAlso mItemPaymentParsedQueue.Count = 0 Then
                    Exit While
                End If

            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemPayment " + " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            ' Saves a trace of the failure, alongside the error record made by NewError.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on its own thread. It opens an iterator query and queues one parsed list per page
    ''' until the expected total has been fetched or a page comes back empty.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim itemPaymentTemp As New List(Of ItemPayment)
        Try

            ' True starts a new iterator query. The call sets gRetCount, gIteratorRemainingCount
            ' and gIteratorID, and the lines below read them.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' The expected total is this page plus what the iterator reports as remaining.
            ' Example: 1000 + 1500 = 2500. This overwrites the count that Populate stored.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek leaves the raw response in the queue so it can be traced before Dequeue hands
            ' it to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemPaymentQueryRs(itemPaymentTemp, mResponseQueue.Dequeue, False, False)
            SyncLock mItemPaymentParsedQueue
                mItemPaymentParsedQueue.Enqueue(itemPaymentTemp)
            End SyncLock
            ' A fresh list is made for each page, because the consumer thread now holds the list
            ' that was just queued.
            itemPaymentTemp = New List(Of ItemPayment)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If
            While mRecordCount < gtotalRecord

                If gCancel Then
                    Exit Sub
                End If
                ' Waits in 100 ms steps while more than 10 raw responses are queued.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While

                ' False with the stored gIteratorID continues the same iterator instead of
                ' starting a new one.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                itemPaymentTemp = New List(Of ItemPayment)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemPaymentQueryRs(itemPaymentTemp, mResponseQueue.Dequeue, False, False)
                SyncLock mItemPaymentParsedQueue
                    mItemPaymentParsedQueue.Enqueue(itemPaymentTemp)
                End SyncLock

                mRecordCount += Integer.Parse(gRetCount)
                ' A page of zero records ends fetching even if mRecordCount is still below the
                ' total, so the loop cannot spin forever.
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception
            ' An abort from the consumer thread, or a cancel, ends the thread quietly. Only other
            ' failures are logged and recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemPayment " + " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub
#End Region
End Class
