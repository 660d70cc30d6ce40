' Copies QB ItemSalesTax records into a relational database, and sends database changes back to
' QB. A read goes request, status check, WalkItemSalesTaxQueryRs into ItemSalesTax objects, then
' SendResponseToDatabase, which picks the Access, SQL Server/Azure, MySQL or Oracle writer. Each
' writer updates or inserts itemsalestax rows by ListID and then replaces the matching rows in the
' items table. Counts above one page use iterator paging, either inline or with a producer thread
' feeding a queue. UpdateQB reads flagged rows and sends add, modify, delete or refresh requests
' one at a time. State moves through g-prefixed globals, so each call reads what the previous call
' left there.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Xml
Imports ComEnums
Imports OQBFoundationClass
Imports OQBSDKCore
Imports Enumerations

''' <summary>
''' Populate, RefreshFromQB and GetItemSalesTaxesNameFromQB each start with a new itemSalesTaxList,
''' and UpdateQB starts with a new itemSalesTaxListToUpd, so one instance can run these operations
''' in turn. Progress reaches the caller through the three events and through globals such as
''' gRecordSent and gtotalRecord. Errors are written to glog and NewError and are not thrown.
''' </summary>
Public Class ItemSalesTaxes

    ''' <summary>
    ''' Working buffer of parsed records. It is replaced with a new list, never cleared, at the
    ''' start of each operation and before each page or single-record refresh.
    ''' GetItemSalesTaxesNameFromQB returns this same object in most paths, so a later call on the
    ''' instance swaps in a fresh list and does not change the one already handed out.
    ''' </summary>
    Public itemSalesTaxList As New List(Of ItemSalesTax)
    ''' <summary>
    ''' UpdateQB fills this from four database readers in the order refresh, update, add, delete.
    ''' The Operation field of each entry picks which QB request is sent for it.
    ''' </summary>
    Public itemSalesTaxListToUpd As New List(Of ItemSalesTax) 'this one is used to refresh db and to update QB

    ''' <summary>
    ''' TableNameQB names the QB object in requests, traces and NewError entries. TableNameDB is the
    ''' database table used in the SQL, and it is also the value stored in the TableName column of
    ''' the items table.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSalesTax"
    Public Const TableNameDB As String = "itemsalestax"
    Public Const EnumTableName As qbTableName = qbTableName.ItemSalesTax
    ''' <summary>
    ''' None of the methods in this class test these flags. They are compile-time constants, exposed
    ''' as Public members of the class.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records received on the paged paths. PopulateBlock and
    ''' PopulateBlockMultiThreat reset it to 0. GetRecordsFromQb sets it to the first page's size,
    ''' and both paging loops add each later page's gRetCount and continue while it is below
    ''' gtotalRecord.
    ''' </summary>
    Private mRecordCount As Integer = 0

    Public Event StatusEvent(_Status As String) 'Event to show the status to the user.
    ''' <summary>
    ''' The database writers raise this once per row with (gRecordSent, gtotalRecord). The QB add,
    ''' modify and delete paths raise it with their own counters, for example (gRecordAdded,
    ''' gRecordAddCount).
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer) 'Events to notify users when the sendig of records happen
    ''' <summary>
    ''' Raised by whichever method sees gCancel, just before it returns. If a caller checks gCancel
    ''' again afterwards, as UpdateQB does after each row, the event is raised a second time for the
    ''' same cancel.
    ''' </summary>
    Public Event CancelEvent() 'This is used to Cancel any operation that it is in process

    ''' <summary>
    ''' Raw XML pages in GetRecordsFromQb. Each page is enqueued and then dequeued for parsing
    ''' straight away, on that same thread.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed pages passed from the GetRecordsFromQb thread to the PopulateBlockMultiThreat loop.
    ''' Enqueue and Dequeue both run under SyncLock on this queue object. PopulateBlockMultiThreat
    ''' replaces the queue before it starts the producer, so pages from an earlier run are never
    ''' seen.
    ''' </summary>
    Private mItemSalesTaxParsedQueue As New Queue(Of List(Of ItemSalesTax))

    ''' <summary>
    ''' Returns the sales-tax items with only their names requested. The count query runs first. A
    ''' count of "0" skips the request and falls through to the status-message checks, which log and
    ''' return the empty list. Every exit returns a list, never Nothing. A status code of "-1"
    ''' returns a fresh empty list instead of itemSalesTaxList.
    ''' </summary>
    Public Function GetItemSalesTaxesNameFromQB() As List(Of ItemSalesTax)
        Dim fieldlist As New List(Of String)
        Try

            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemSalesTaxList
            End If

            ' gRetCount is read as this call's answer. It is compared as text, so only the exact
            ' string "0" skips the request; any other text, including text that isn't a number,
            ' goes on to the request.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemSalesTax)
            If gRetCount = "0" Then

            Else

                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Sales Taxes name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxList
                End If

                'build field list to search and send request
                fieldlist.Add("Name")

                ' The request names the single field Name. WalkItemSalesTaxRet sets only the
                ' properties whose elements appear in the reply, so every other field of each
                ' returned object keeps its initial value.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", fieldlist)

                RaiseEvent StatusEvent("QuickBooks Queried: Item Sales Taxes name retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxList
                End If

                ' An empty gResponse counts as failure. gStatusMessage carries the reason into the
                ' log, and the list, still empty, is returned.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                    Return itemSalesTaxList
                End If
                ' gStatusCode and gStatusMessage are tested only after GetAttributes(TableNameQB)
                ' has run on this reply. Moving the checks above this call would make them read
                ' the status left over from an earlier request.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                    Return New List(Of ItemSalesTax)
                End If

                ' Only status "0" is parsed. Any other code except "-1" falls through to the
                ' not-found check below and then to the general error log.
                If gStatusCode = "0" Then
                    WalkItemSalesTaxQueryRs(itemSalesTaxList)
                    Return itemSalesTaxList
                End If

            End If

            ' Reached when the count was "0", or when the status was neither "0" nor "-1". The
            ' exact not-found text is logged as a warning; every other message is logged as an
            ' error. Both return the same empty list, so a caller can tell them apart only from
            ' the log.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSalesTax is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemSalesTaxList
            End If

            glog.LogEntry(gError, "Error GetItemSalesTaxesNameFromQB  ItemSalesTax   Table. " & gStatusMessage, gMyName, False)

            Return itemSalesTaxList

        Catch ex As Exception
            ' Exceptions are logged and recorded with NewError, and whatever itemSalesTaxList
            ' holds at that moment is returned. Nothing is rethrown.
            glog.LogEntry(gError, "Error GetItemSalesTaxesNameFromQB ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error GetItemSalesTaxesNameFromQB ", ex.Message, "")
            Return itemSalesTaxList
        End Try

    End Function

    ''' <summary>
    ''' Full load of the itemsalestax table. Returns False on cancel, an empty reply, status "-1", a
    ''' failed database connection or an exception. Returns True after writing, on the not-found
    ''' message, or on any other leftover status, which is logged only as a warning. When the count
    ''' exceeds gTask.AmountRecordsPerQuery, it hands over to a paged method and returns that
    ''' method's result.
    ''' </summary>
    Public Function Populate() As Boolean
        Try

            glog.LogEntry(gInfo, "Populating ItemSalesTax Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemSalesTax Table.")

            ' The database writers raise RecordEvent with gRecordSent. Resetting it here restarts
            ' per-row progress for this table.
            gRecordSent = 0

            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancel is checked between stages. Each check raises CancelEvent and returns False. A
            ' cancel before the "del" step leaves the database table untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordCount is the plain count query; GetItemSalesTaxesNameFromQB uses
            ' GetRecordCountFullPopulateTables instead. gRetCount holds the answer as text.
            GetRecordCount(TableNameQB, qbTableName.ItemSalesTax)
            If gRetCount = "0" Then

            Else

                ' Example: a count of "1200" with AmountRecordsPerQuery 500 takes a paged path,
                ' while "300" stays on the single request below. A count that doesn't parse as an
                ' Integer also stays on the single request. TryParse writes gtotalRecord either
                ' way, but the single-request path reassigns it before any row is sent.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between two paged methods.
                        ' PopulateBlockMultiThreat reads pages on a separate thread while this
                        ' thread writes them. PopulateBlock alternates reading and writing on this
                        ' thread.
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

                ' One request for every record. It is used only when the count fits in one page or
                ' could not be parsed.
                SendRequestToQB(TableNameQB, qbTableName.ItemSalesTax)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply returns False here, where GetItemSalesTaxesNameFromQB returns an
                ' empty list. Nothing has been written to the database at this point.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)

                ' Status "-1" is a hard failure and returns False. Other non-zero codes skip the
                ' write and reach the message checks below, which return True.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then

                    ' The trace is saved before parsing, with an empty second argument. The paged
                    ' methods pass a page's XML or the running count in that position instead.
                    TracePopulateSave(TableNameQB, "")
                    WalkItemSalesTaxQueryRs(itemSalesTaxList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' In "del" append mode, and only when gTableHasRecords is False, the table is
                    ' emptied before writing. It is recreated when gCreateTablesFromScratch is
                    ' set; otherwise its rows are deleted. The same block appears in both paged
                    ' methods, so a change here needs the same change there.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after the table is prepared and before any row is
                    ' written. The writers use the shared connection objects (oConnAccess,
                    ' oConnSQL, oConnMySQL, oConnOracle) and never open them, so this call has to
                    ' succeed first.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False)  'no exit
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is reset to the number of parsed records, so RecordEvent
                    ' reports progress against the rows actually sent rather than the count
                    ' query's answer.
                    gtotalRecord = itemSalesTaxList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(itemSalesTaxList)
                    Return True
                End If
            End If

            ' Reached when the count was "0", or when the status was neither "0" nor "-1". The
            ' not-found message returns True, so an empty table counts as populated.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSalesTax is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate ItemSalesTax Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            ' Exceptions from the parser or the writers are usually caught inside them. This
            ' handler sees the rest, records them, and returns False.
            glog.LogEntry(gError, "Error Populating ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Paged load. GetRecordsFromQb runs on its own thread and queues each parsed page, while this
    ''' thread writes pages as they arrive. Returns True once the producer has finished and the
    ''' queue is drained. Returns False on cancel, a failed connection or an exception. The shared
    ''' buffers and mRecordCount are reset before the thread starts.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' An estimate of rows still to write, taken from the count query. It drops by
        ' AmountRecordsPerQuery for each page written, whatever that page's real size. Example:
        ' 1200 at 500 per page goes to 700, 200 and then -300, so it reaches zero or below only
        ' after the third page.
        Dim totalRecordTemp As Integer = gtotalRecord

        Try

            mResponseQueue = New Queue(Of String)
            mItemSalesTaxParsedQueue = New Queue(Of List(Of ItemSalesTax))
            mRecordCount = 0
            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' This runs before the producer thread starts, so the table is ready before any page
            ' can reach the writer.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            Dim QbRecordRetrieval As Threading.Thread
            QbRecordRetrieval = New Threading.Thread(AddressOf GetRecordsFromQb)
            ' The producer is already requesting pages when the connection below is tried. If the
            ' connection fails, this method returns False without stopping the thread, which keeps
            ' fetching pages into mItemSalesTaxParsedQueue.
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False) 'no exit
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The queue is polled without waiting. An empty queue goes straight back to the cancel
            ' check, so a cancel is seen even before any page arrives. Once the producer has ended
            ' and its last page is taken, the loop ends.
            Do While True

                If gCancel Then
                    ' Abort raises a ThreadAbortException inside GetRecordsFromQb. Its handler
                    ' sees the "Thread was being aborted" text or gCancel and exits without
                    ' logging.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If Not QbRecordRetrieval.IsAlive AndAlso mItemSalesTaxParsedQueue.Count = 0 Then Exit Do
                If mItemSalesTaxParsedQueue.Count = 0 Then
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                totalRecordTemp = totalRecordTemp - gTask.AmountRecordsPerQuery
                ' The dequeued list is the object the producer built. The producer creates a new
                ' list before parsing each following page, so writing this one never shares a list
                ' with the page being parsed.
                SyncLock mItemSalesTaxParsedQueue
                    itemSalesTaxList = mItemSalesTaxParsedQueue.Dequeue
                End SyncLock

                SendResponseToDatabase(itemSalesTaxList)

                ' The field is pointed at a new empty list, so it no longer references the page
                ' just written.
                itemSalesTaxList = New List(Of ItemSalesTax)

                ' Second exit test, made after each write. It also requires the estimate to be
                ' used up. The test at the top of the loop ends the loop once the producer has
                ' stopped and the queue is empty, with or without the estimate.
                If totalRecordTemp <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemSalesTaxParsedQueue.Count = 0 Then
                    Exit Do
                End If

            Loop

            Return True
        Catch ex As Exception
            ' Besides logging and NewError, this path saves an error trace; the other populate
            ' handlers don't.
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer for PopulateBlockMultiThreat. It starts an iterator query, parses each page into
    ''' its own list, enqueues it, and asks for the next page with gIteratorID until the received
    ''' count reaches the total or a page comes back empty. It writes gtotalRecord, gResponse and
    ''' the iterator globals from this thread, while the writer thread reads gtotalRecord for
    ''' RecordEvent.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        Dim itemSalesTaxLists1 As New List(Of ItemSalesTax)

        Try

            ' True with an empty ID starts a new iterator, and later calls pass False with
            ' gIteratorID to continue it. After each call, gResponse, gRetCount,
            ' gIteratorRemainingCount and gIteratorID are read as that page's results.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, True, "")

            mResponseQueue.Enqueue(gResponse)

            ' The total is this page's size plus what the iterator reports as remaining. Example:
            ' a first page of 500 with 700 remaining gives 1200. Pages of 500 and 200 then bring
            ' mRecordCount to 1000 and 1200, and the loop ends. CInt throws on non-numeric text,
            ' which ends the thread through the handler below.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' Peek hands the page's XML to the trace before Dequeue removes it and passes the same
            ' string to the parser. Swapping the two calls would trace the next page, or fail on
            ' an empty queue.
            WalkItemSalesTaxQueryRs(itemSalesTaxLists1, mResponseQueue.Dequeue)
            SyncLock mItemSalesTaxParsedQueue
                mItemSalesTaxParsedQueue.Enqueue(itemSalesTaxLists1)
            End SyncLock
            itemSalesTaxLists1 = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel after the first page stops the producer without raising CancelEvent; the
            ' writer loop sees gCancel itself and raises it.
            If gCancel Then Exit Sub

            Do While mRecordCount < gtotalRecord

                If gCancel Then Exit Sub

                ' Throttle: while more than ten raw pages are waiting, the thread sleeps 100 ms
                ' and checks again without sending a request.
                If mResponseQueue.Count > 10 Then
                    Threading.Thread.Sleep(100)
                    Continue Do
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)

                itemSalesTaxLists1 = New List(Of ItemSalesTax)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemSalesTaxQueryRs(itemSalesTaxLists1, mResponseQueue.Dequeue)

                SyncLock mItemSalesTaxParsedQueue
                    mItemSalesTaxParsedQueue.Enqueue(itemSalesTaxLists1)
                End SyncLock

                ' The count grows by each page's size. Paging stops once it reaches the total
                ' taken from the first page, or when a page comes back empty.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit Do

            Loop

        Catch ex As Exception

            ' An abort, or any failure after a cancel, exits without logging. Other errors are
            ' logged and recorded. In every case the thread then ends, and the writer loop notices
            ' this through IsAlive and drains what was queued.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")

        End Try


    End Sub

    ''' <summary>
    ''' Paged load on one thread: read a page, parse it, write it, repeat. Returns True when the
    ''' loop ends normally, and False on cancel, a failed connection or an exception. The first page
    ''' is written before gtotalRecord is taken from it, so RecordEvent for that page reports
    ''' against the total parsed in Populate.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try

            gRecordSent = 0
            mRecordCount = 0
            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts a new iterator. Later pages pass False and gIteratorID, which this call
            ' leaves set.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' With no response argument, the parser reads gResponse, which holds the page just
            ' fetched.
            WalkItemSalesTaxQueryRs(itemSalesTaxList)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSalesTax Table. NO database connection.", gMyName, False) 'no exit
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(itemSalesTaxList)

            ' The total is fixed from the first page: its size plus gIteratorRemainingCount.
            ' Example: 500 received and 1300 remaining gives 1800, which takes three more pages,
            ' the last one of 300.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)
            ' The running count is traced after each written page, where GetRecordsFromQb traces
            ' the page XML.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord

                itemSalesTaxList = New List(Of ItemSalesTax)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count advances before parsing, so a page that fails to parse still counts as
                ' received and the loop moves on to the next one. An empty page ends the loop.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then
                    Exit Do
                End If

                WalkItemSalesTaxQueryRs(itemSalesTaxList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(itemSalesTaxList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            Return True
        Catch ex As Exception
            ' A failed CInt on the iterator counts, or an error outside the writers, ends the
            ' paging here. Pages already written stay in the database.
            glog.LogEntry(gError, "Error Populating Block ItemSalesTax  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental update from QB. Deleted-record handling runs first, then a refresh query whose
    ''' reply is parsed and written in one pass; this path never pages. The not-found messages
    ''' return False here, while Populate returns True for them, so False can mean "nothing changed"
    ''' as well as failure.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing ItemSalesTax Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemSalesTax Table.")

            gRecordSent = 0

            itemSalesTaxList = New List(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the refresh query, so records deleted in QB are handled before changed
            ' records are written. Its own errors are caught inside it and don't stop the refresh.
            HandlesDeletedListFromQB()

            ' Sends the refresh query; only the reply to this request is processed here. The
            ' status checks below follow the same order as in Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemSalesTax)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemSalesTax: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then

                ' The refresh trace is saved before parsing, as in Populate.
                TraceRefreshSave(TableNameQB)

                WalkItemSalesTaxQueryRs(itemSalesTaxList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress is measured against the parsed count, and gRecordSent restarts from
                ' zero for the write.
                gtotalRecord = itemSalesTaxList.Count
                gRecordSent = 0

                SendResponseToDatabase(itemSalesTaxList)

                Return True
            End If

            ' Two forms of the not-found text are matched: the bare one, and one prefixed with the
            ' table name. Both log at info level and return False, the same result as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ItemSalesTax table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            If gStatusMessage = "ItemSalesTax table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing ItemSalesTax table. " & gStatusMessage, gMyName, False)

            Return False

        Catch ex As Exception

            glog.LogEntry(gError, "Error Refreshing ItemSalesTax table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asks QB for deleted list records of this type and, when the status is "0", parses them into
    ''' gListDeletedRetList. Two independent options then act on that list. One deletes each ListID
    ''' from both the items table and itemsalestax; the other passes each record to
    ''' SendListDeletedRecordsToDatabase. Both, one or neither may run.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        Try

            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.ItemSalesTax)

            ' This reply's status is read by GetAttributesListDeleted, not GetAttributes, so the
            ' gStatusCode test below refers to the deleted-list reply.
            GetAttributesListDeleted()

            If gStatusCode = "0" Then

                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' result is passed to the itemsalestax delete, and the record is logged only
                    ' when result is still True afterwards. It is declared once before the loop,
                    ' so its value carries over from one record to the next.
                    Dim result As Boolean = True
                    For Each listDeleted As ListDeletedRet In gListDeletedRetList
                        ' The items-table delete passes False, and its outcome is not checked.
                        ' Only the itemsalestax delete decides the log entry.
                        DeleteListRecordFromDB("items", listDeleted.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, listDeleted.ListID, result)
                        If result Then glog.LogEntry(gInfo, listDeleted.PrintData, "ListDeleted", False)
                    Next
                End If

                ' Each deleted record is written through SendListDeletedRecordsToDatabase. This
                ' step runs whether or not the database rows were deleted above.
                If gSendDeletedRecordsToDatabase Then
                    For Each listDeleted In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(listDeleted)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemSalesTax table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Pushes database changes to QB. Rows are gathered from four readers, the request and response
    ''' logs are reset, and the expected counts for RecordEvent are read from gTableList. Each row
    ''' is then dispatched by its Operation value. A failure on one row is logged and the loop goes
    ''' on; a cancel stops after the current row. Returns True after the loop unless a cancel or an
    ''' outer exception occurs.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim singleRequest As Integer

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemSalesTax table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemSalesTax table.")

            gRecordSent = 0
            ' singleRequest starts at 1 and rises by one for every row, including failed rows and
            ' rows whose Operation matches nothing. It is the request ID passed to add and modify
            ' requests. Example: rows refresh, update, add get 1, 2 and 3, and the update is sent
            ' as request 2.
            singleRequest = 1
            ' Every add, modify and delete appends a (ListID, XML) pair to these lists. They are
            ' recreated here, so they hold only this run's requests and replies.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            itemSalesTaxListToUpd = New List(Of ItemSalesTax)

            ' The readers are read in this order, so itemSalesTaxListToUpd holds refresh rows
            ' first, then updates, adds and deletes, and QB receives them in that order. A reader
            ' returned as Nothing is skipped.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim itemSalesTax As New ItemSalesTax
                    itemSalesTax.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTax)
                Loop
                ' Each reader is closed before dataReaderObject is reassigned to the next query.
                dataReaderObject.Close()
            End If


            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim itemSalesTax As New ItemSalesTax
                    itemSalesTax.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTax)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim itemSalesTax As New ItemSalesTax
                    itemSalesTax.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTax)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim itemSalesTax As New ItemSalesTax
                    itemSalesTax.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTax)
                Loop
                dataReaderObject.Close()
            End If

            ' A cancel while the rows were loaded stops before any QB request is sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These totals are read from the gTableList entry named by gCurrentTableNameDB, not
            ' from TableNameDB. They serve only as the second argument of RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount

            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each tempItemSalesTax As ItemSalesTax In itemSalesTaxListToUpd
                Try

                    ' gIDKEYUpdating and gUserData are set for each row before dispatch.
                    ' RefreshRecords queries the ListID held in gIDKEYUpdating. The add, modify
                    ' and refresh paths copy gUserData onto the record they write back.
                    gIDKEYUpdating = tempItemSalesTax.ListID
                    gUserData = tempItemSalesTax.UserData

                    ' Operation is compared case-sensitively with exact lower-case values. A row
                    ' whose Operation matches none of the four sends nothing but still uses up a
                    ' request ID.
                    If tempItemSalesTax.Operation = "delete" Then DeleteRecords(tempItemSalesTax)

                    If tempItemSalesTax.Operation = "add" Then AddRecords(tempItemSalesTax, singleRequest)

                    If tempItemSalesTax.Operation = "update" Then ModRecords(tempItemSalesTax, singleRequest)

                    If tempItemSalesTax.Operation = "refresh" Then RefreshRecords(tempItemSalesTax)

                    ' The ID is advanced on success here and in the handler below, so numbering
                    ' stays the same whether or not a row fails.
                    singleRequest += 1

                Catch ex As Exception
                    singleRequest += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTax table. ListID:" & tempItemSalesTax.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The update trace is saved only when the loop completes; a cancel returns before it.
            TraceUpdateSave(TableNameQB)

            Return True


        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTax table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Re-reads one record from QB by ListID and overwrites its database row. Success sets
    ''' gOperationResult to "Refreshed" and marks the row through SetOperationFieldListID. An error
    ''' severity or an empty reply is logged and recorded. The parameter is used only for the ListID
    ''' in the exception log, because the query uses gIDKEYUpdating.
    ''' </summary>
    Private Sub RefreshRecords(_tempItemSalesTax As ItemSalesTax)

        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The ListID comes from gIDKEYUpdating, which UpdateQB sets just before calling this
            ' method. A different caller would have to set it first.
            SendRequestToQB_ListID(TableNameQB, qbTableName.ItemSalesTax, gIDKEYUpdating)

            GetAttributes(TableNameQB)


            ' Success is any severity other than "Error" together with a non-empty reply, so a
            ' warning still counts. If the reply holds no record, First throws, and the handler
            ' below logs the exception.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                itemSalesTaxList = New List(Of ItemSalesTax)
                WalkItemSalesTaxQueryRs(itemSalesTaxList, gResponse)
                ' WalkItemSalesTaxRet never sets UserData, so the value read from the database row
                ' is copied on before writing, and the writer includes it in the statement.
                itemSalesTaxList.First.UserData = gUserData
                SendResponseToDatabase(itemSalesTaxList)

                gOperationResult = "Refreshed"
                ' gOperationResult is set before this call, so SetOperationFieldListID records
                ' "Refreshed" against the ListID that QB returned.
                SetOperationFieldListID(TableNameDB, itemSalesTaxList.First.ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else

                ' The not-found text adds a warning, but the error entry and NewError below are
                ' written for it as well.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemSalesTax is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database ItemSalesTax Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one record in QB by ListID. Trial mode stops it before any request. On status "0",
    ''' the delete is counted and, when gRefreshDatabase is set, the itemsalestax row is removed;
    ''' otherwise the database row stays. On failure the error is recorded, and the row is marked
    ''' "Error" when gSetOperationFieldToResult is set.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemSalesTax As ItemSalesTax)

        Try
            ' In trial mode the row is skipped with only a warning. It is not marked, and nothing
            ' is added to the request or response lists.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempItemSalesTax.ListID, TableNameQB)
            ' The request and the reply are logged whatever the outcome. The reply entry joins
            ' gResponse and gResponseQBError, so any QB error text is stored with the raw reply.
            gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gResponse & gResponseQBError))

            ' Success is judged by gStatusCode alone. The add and modify paths use gStatusSeverity
            ' and a non-empty reply instead.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemSalesTax.ListID, gMyName, False)

                If gRefreshDatabase Then
                    ' Only the itemsalestax row is removed here. The items-table row with the same
                    ' ListID is not touched by this method.
                    DeleteListRecordFromDB(TableNameDB, _tempItemSalesTax.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemSalesTax.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemSalesTax. Record: " & _tempItemSalesTax.ListID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one database row to QB. The record first checks itself with CheckBeforeSend_AddRq,
    ''' where an empty string means it may be sent. The XML is then built as header, body and footer
    ''' and sent, and the reply is read by GetAttributesFromAddRs. _requestID is passed to the
    ''' header.
    ''' </summary>
    Private Sub AddRecords(_tempItemSalesTax As ItemSalesTax, _requestID As Integer)
        Dim CheckBeforeSend As String

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            CheckBeforeSend = ""

            ' The record's own pre-check returns an error text, or an empty string when the row
            ' may be sent. A non-empty text goes to the Else branch at the end, which logs it
            ' without contacting QB.
            CheckBeforeSend = _tempItemSalesTax.CheckBeforeSend_AddRq()

            If CheckBeforeSend = "" Then

                ' The header takes _requestID, the body is added by BuildXml_AddRq, and the footer
                ' closes the request. GetXmlRequest is read only after these steps.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends this row before the footer and the send, and marks it as a failed
                ' add.
                CheckBeforeSend = _tempItemSalesTax.BuildXml_AddRq()
                If CheckBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, CheckBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)


                ' NewSendRequest sends what the builder holds. gResponse is overwritten with the
                ' reply, which becomes the input to GetAttributesFromAddRs and to the parse below.
                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult is first set from the reply: "Error" when gResponseQBError has
                ' text, otherwise the severity text itself. The branches below overwrite it with
                ' "Added" or "Error".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gResponse))

                ' gRecordAdded counts only successful adds, and RecordEvent fires only for them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' With gRefreshDatabase set, the old row is deleted by its database ListID and
                    ' the record from QB's reply is inserted in its place, so the row takes the
                    ' ListID from the reply. SetOperationFieldListID then marks it under that
                    ' ListID. Without the option, the row keeps its old ListID and is marked only
                    ' when gSetOperationFieldToResult is set.
                    If gRefreshDatabase Then
                        DeleteListRecordFromDB(TableNameDB, _tempItemSalesTax.ListID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        itemSalesTaxList = New List(Of ItemSalesTax)

                        ' The True flag makes the parser look for the ItemSalesTaxAddRs element
                        ' instead of the query response.
                        WalkItemSalesTaxQueryRs(itemSalesTaxList, gResponse, True) 'means it came from AddRq

                        itemSalesTaxList.First.UserData = gUserData

                        SendResponseToDatabase(itemSalesTaxList)

                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, itemSalesTaxList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                        End If
                    End If
                Else
                    ' A QB failure always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says. A failed pre-check, in the Else below,
                    ' marks it only when that option is set.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemSalesTax. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A failed pre-check still adds an entry to both lists. The response entry holds
                ' the pre-check's error text in place of a QB reply.
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, CheckBeforeSend))
                glog.LogEntry(gError, "ItemSalesTax table. ListID: " & _tempItemSalesTax.ListID & ". Error . " & CheckBeforeSend, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                End If
                NewError(TableNameQB, "AddRecords", CheckBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Sends one modify request to QB, built like AddRecords but with the ModRq builders. When the
    ''' reply's status is "3200", the EditSequence carried in that reply is copied onto the record,
    ''' and the request is rebuilt and resent from the Retry label with the same request ID.
    ''' </summary>
    Private Sub ModRecords(_tempItemSalesTax As ItemSalesTax, _requestID As Integer)
        Dim CheckBeforeSend As String

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            CheckBeforeSend = ""

            ' The modify pre-check follows the same rule as the add pre-check: an empty string
            ' lets the row be sent.
            CheckBeforeSend = _tempItemSalesTax.CheckBeforeSend_ModRq()

            If CheckBeforeSend = "" Then

Retry:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                ' error) ends this row before the send, and marks it as a failed modify.
                CheckBeforeSend = _tempItemSalesTax.BuildXml_ModRq()
                If CheckBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, CheckBeforeSend))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                ' For status "3200", the reply is parsed and its EditSequence replaces the
                ' record's, then the request is rebuilt. There is no retry counter, so the jump
                ' repeats for as long as replies carry that status. The request and reply of an
                ' attempt that jumps back are not added to the logs; only the final attempt's are.
                If gStatusCode = "3200" Then
                    Dim retryItemSalesTaxList As New List(Of ItemSalesTax)

                    ' Passing False, True selects the ItemSalesTaxModRs element.
                    WalkItemSalesTaxQueryRs(retryItemSalesTaxList, gResponse, False, True)
                    _tempItemSalesTax.EditSequence = retryItemSalesTaxList.First.EditSequence
                    GoTo Retry
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The entries are added after any retries, so they hold the last request built and
                ' its reply.
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gResponse))

                ' Success sets "Updated" before the refresh branch, so the SetOperationFieldListID
                ' call inside it records that value. Only successful modifies are counted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then
                        ' Unlike AddRecords, the old row is not deleted first. The writer updates
                        ' the row in place when its ListID count query runs and finds it.
                        itemSalesTaxList = New List(Of ItemSalesTax)

                        WalkItemSalesTaxQueryRs(itemSalesTaxList, gResponse, False, True)

                        itemSalesTaxList.First.UserData = gUserData

                        SendResponseToDatabase(itemSalesTaxList)
                        SetOperationFieldListID(TableNameDB, itemSalesTaxList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSalesTax. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemSalesTax.ListID, CheckBeforeSend))
                glog.LogEntry(gError, "ItemSalesTax table. ListID: " & _tempItemSalesTax.ListID & ". Error . " & CheckBeforeSend, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                End If
                NewError(TableNameQB, "ModRecords", CheckBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Routes a parsed list to the writer for gDatabaseSchema.DbType. SQL Server and Azure share
    ''' SQLServerPopulate, and any other type writes nothing. Exceptions are only logged, not passed
    ''' to NewError or to the caller, so callers such as Populate still return True afterwards.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemSalesTaxList As List(Of ItemSalesTax))

        Try

            ' Each writer handles errors row by row itself, so this handler sees only failures
            ' outside those per-row blocks.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemSalesTaxList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemSalesTaxList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSalesTax Response to database. " & ex.Message, gMyName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes each record to itemsalestax through OLE DB, then in a second pass replaces its row in
    ''' the items table. For each row it counts existing rows with the same ListID to choose UPDATE
    ''' or INSERT, builds the statement from the non-empty fields, and binds every value as a
    ''' parameter. Each row has its own Try, so a bad row is logged and the rest still go. A cancel
    ''' stops the current pass and skips the second one.
    ''' </summary>
    Private Sub AccessPopulate(_itemSalesTaxList As List(Of ItemSalesTax))
        Dim sqlStatement As String = ""
        Dim sqlStaticStatement As String = ""
        Dim sqlParameters As String = ""
        Dim sqlStaticParameters As String = ""

        ' iCount is an Object because ExecuteScalar returns one, and it is declared outside the
        ' loop. The count query's condition reads only globals that nothing in the loop changes,
        ' so it runs for every row or for none. When it runs for none, iCount stays 0 and every
        ' row is inserted.
        Dim iCount As Object = 0

        For Each tempItemSalesTax In _itemSalesTaxList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent is counted before the write, so it includes rows whose write fails.
                gRecordSent += 1
                sqlStatement = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs when UserData is supported, when gAppendData is empty,
                ' or when the table already had records. Otherwise, for example in "del" mode on a
                ' table that started empty, rows are inserted without checking.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlStaticStatement = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"

                    commandAccess = New OleDbCommand(sqlStaticStatement, oConnAccess)
                    ' If(ListID, "") passes an empty string when ListID is Nothing, so the query
                    ' still runs and matches only rows whose ListID is empty.
                    commandAccess.Parameters.AddWithValue("@ListID", If(tempItemSalesTax.ListID, ""))
                    iCount = commandAccess.ExecuteScalar()
                End If

                If iCount > 0 Then

                    ' Example with every field filled and LSData off: "UPDATE itemsalestax Set
                    ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,EditSequence=@EditSequence,...,UserData=@UserData
                    ' WHERE ListID=@ListID". Every later fragment starts with a comma, so without
                    ' TimeCreated the leading comma is removed before the WHERE is added.
                    sqlStatement = "UPDATE " & TableNameDB & " Set "

                    ' OLE DB binds parameters by position, not by name, so each fragment is
                    ' appended in the same order as its parameter. ListID is added last because
                    ' its placeholder is in the WHERE at the end.
                    commandAccess = New OleDbCommand

                    With commandAccess

                        .Parameters.Clear()


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlStatement = sqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlStatement = sqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlStatement = sqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlStatement = sqlStatement & ",Name=@Name"
                        End If


                        ' These columns are always set, to DBNull when the value is empty:
                        ' BarCodeValue, ItemDesc and the ClassRef, TaxVendorRef and
                        ' SalesTaxReturnLineRef pairs. Clearing one in QB therefore clears it in
                        ' the row. The other fields are left out when empty, so their stored
                        ' values stay.
                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",BarCodeValue=@BarCodeValue"

                        If tempItemSalesTax.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Other text throws, and the row goes to the catch without being
                            ' written.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlStatement = sqlStatement & ",IsActive=@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_ListID=@ClassRef_ListID"

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_FullName=@ClassRef_FullName"


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ItemDesc=@ItemDesc"

                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlStatement = sqlStatement & ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture's number
                            ' format.
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlStatement = sqlStatement & ",TaxRate=@TaxRate"
                        End If

                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_ListID=@TaxVendorRef_ListID"

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_FullName=@TaxVendorRef_FullName"


                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlStatement = sqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlStatement = sqlStatement & ",UserData=@UserData"
                        End If

                        ' LSData is written only when gSetLSDataQBAddedQBUpdated is on. Equal
                        ' creation and modification times give "QBAdded"; an earlier creation time
                        ' gives "QBUpdated"; a creation time after the modification time adds no
                        ' LSData. Both times have to parse, because an empty one makes Date.Parse
                        ' throw, and the row then goes to the catch.
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        ' With an empty ListID, no WHERE clause is appended, and the statement
                        ' applies to every row in the table.
                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlStatement = sqlStatement & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' gRowsUpdated and gRowsAdded follow ExecuteNonQuery, so they count only
                    ' statements that ran without an exception.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sqlParameters = ""
                    sqlStaticParameters = ""
                    ' The column list and the value list are built in step, so the Nth column
                    ' pairs with the Nth placeholder, which positional binding needs. Empty fields
                    ' are left out, so their columns take the table default. Example: with ListID,
                    ' Name and TaxRate set, the statement is INSERT INTO itemsalestax (
                    ' ListID,Name,TaxRate ) VALUES ( @ListID,@Name,@TaxRate ).
                    sqlStatement = "INSERT INTO " & TableNameDB & " ( "

                    commandAccess = New OleDbCommand

                    With commandAccess

                        .Parameters.Clear()

                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlParameters = sqlParameters & "ListID"
                            sqlStaticParameters = sqlStaticParameters & "@ListID"
                        End If


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlParameters = sqlParameters & ",TimeCreated"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlParameters = sqlParameters & ",TimeModified"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlParameters = sqlParameters & ",EditSequence"
                            sqlStaticParameters = sqlStaticParameters & ",@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlParameters = sqlParameters & ",Name"
                            sqlStaticParameters = sqlStaticParameters & ",@Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                            sqlParameters = sqlParameters & ",BarCodeValue"
                            sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                        End If


                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlParameters = sqlParameters & ",IsActive"
                            sqlStaticParameters = sqlStaticParameters & ",@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                            sqlParameters = sqlParameters & ",ClassRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_ListID"
                        End If

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                            sqlParameters = sqlParameters & ",ClassRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_FullName"
                        End If


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                            sqlParameters = sqlParameters & ",ItemDesc"
                            sqlStaticParameters = sqlStaticParameters & ",@ItemDesc"
                        End If


                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlParameters = sqlParameters & ",IsUsedOnPurchaseTransaction"
                            sqlStaticParameters = sqlStaticParameters & ",@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlParameters = sqlParameters & ",TaxRate"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxRate"
                        End If


                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                            sqlParameters = sqlParameters & ",TaxVendorRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_ListID"
                        End If

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                            sqlParameters = sqlParameters & ",TaxVendorRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_FullName"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_ListID"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_FullName"
                        End If


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlParameters = sqlParameters & ",ExternalGUID"
                            sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlParameters = sqlParameters & ",UserData"
                            sqlStaticParameters = sqlStaticParameters & ",@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try

        Next

        ' Second pass over the same list, for the items table, run after every itemsalestax row.
        ' Each ListID's items row is deleted and re-inserted, so an existing row is replaced
        ' rather than updated. The pass runs whether or not the same record's first-pass write
        ' succeeded.
        For Each tempItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The delete comes first so that the insert below doesn't add a second items row
                ' for a ListID that is already there.
                DeleteListRecordFromDB("items", tempItemSalesTax.ListID, False)

                sqlStaticParameters = ""
                sqlParameters = ""
                sqlStatement = "INSERT INTO " & "items" & " ( "

                commandAccess = New OleDbCommand

                With commandAccess

                    .Parameters.Clear()

                    If tempItemSalesTax.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                        sqlParameters = sqlParameters & "ListID"
                        sqlStaticParameters = sqlStaticParameters & "@ListID"
                    End If

                    If tempItemSalesTax.Name <> "" Then
                        ' The items table has a FullName column, filled here from the record's
                        ' Name.
                        .Parameters.AddWithValue("@FullName", tempItemSalesTax.Name)
                        sqlParameters = sqlParameters & ",FullName"
                        sqlStaticParameters = sqlStaticParameters & ",@FullName"
                    End If

                    ' TableName is always set to TableNameDB, which ties the items row to this
                    ' table.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlParameters = sqlParameters & ",TableName"
                    sqlStaticParameters = sqlStaticParameters & ",@TableName"

                    If tempItemSalesTax.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        sqlParameters = sqlParameters & ",BarCodeValue"
                        sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                    End If

                    If tempItemSalesTax.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                        sqlParameters = sqlParameters & ",ExternalGUID"
                        sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                    End If

                    sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sqlStatement

                End With

                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Same flow as AccessPopulate through SqlClient. Both SQL Server and Azure use this
    ''' method.
    ''' </summary>
    Private Sub SQLServerPopulate(_itemSalesTaxList As List(Of ItemSalesTax))
        Dim sqlStatement As String = ""
        Dim sqlStaticStatement As String = ""
        Dim sqlParameters As String = ""
        Dim sqlStaticParameters As String = ""

        Dim iCount As Object = 0

        For Each tempItemSalesTax In _itemSalesTaxList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlStatement = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same existence check as the Access writer, through SqlClient. SqlClient matches
                ' @-named parameters by name, so their order doesn't have to follow the SQL text.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlStaticStatement = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"

                    commandSQL = New SqlClient.SqlCommand(sqlStaticStatement, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(tempItemSalesTax.ListID, ""))
                    iCount = commandSQL.ExecuteScalar()
                End If

                If iCount > 0 Then

                    sqlStatement = "UPDATE " & TableNameDB & " Set "

                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL

                        .Parameters.Clear()


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlStatement = sqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlStatement = sqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlStatement = sqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlStatement = sqlStatement & ",Name=@Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",BarCodeValue=@BarCodeValue"

                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlStatement = sqlStatement & ",IsActive=@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_ListID=@ClassRef_ListID"

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_FullName=@ClassRef_FullName"


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ItemDesc=@ItemDesc"

                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlStatement = sqlStatement & ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlStatement = sqlStatement & ",TaxRate=@TaxRate"
                        End If

                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_ListID=@TaxVendorRef_ListID"

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_FullName=@TaxVendorRef_FullName"


                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlStatement = sqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlStatement = sqlStatement & ",UserData=@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            End If

                        End If

                        ' Same comma removal and WHERE handling as the Access writer, including
                        ' the unfiltered statement when ListID is empty.
                        sqlStatement = sqlStatement.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlStatement = sqlStatement & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sqlParameters = ""
                    sqlStaticParameters = ""
                    ' The INSERT is built exactly as in the Access writer, leaving out empty
                    ' fields so their columns take the table default.
                    sqlStatement = "INSERT INTO " & TableNameDB & " ( "

                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL

                        .Parameters.Clear()

                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlParameters = sqlParameters & "ListID"
                            sqlStaticParameters = sqlStaticParameters & "@ListID"
                        End If


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlParameters = sqlParameters & ",TimeCreated"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlParameters = sqlParameters & ",TimeModified"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlParameters = sqlParameters & ",EditSequence"
                            sqlStaticParameters = sqlStaticParameters & ",@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlParameters = sqlParameters & ",Name"
                            sqlStaticParameters = sqlStaticParameters & ",@Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                            sqlParameters = sqlParameters & ",BarCodeValue"
                            sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                        End If


                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlParameters = sqlParameters & ",IsActive"
                            sqlStaticParameters = sqlStaticParameters & ",@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                            sqlParameters = sqlParameters & ",ClassRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_ListID"
                        End If

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                            sqlParameters = sqlParameters & ",ClassRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_FullName"
                        End If


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                            sqlParameters = sqlParameters & ",ItemDesc"
                            sqlStaticParameters = sqlStaticParameters & ",@ItemDesc"
                        End If


                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlParameters = sqlParameters & ",IsUsedOnPurchaseTransaction"
                            sqlStaticParameters = sqlStaticParameters & ",@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlParameters = sqlParameters & ",TaxRate"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxRate"
                        End If


                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                            sqlParameters = sqlParameters & ",TaxVendorRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_ListID"
                        End If

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                            sqlParameters = sqlParameters & ",TaxVendorRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_FullName"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_ListID"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_FullName"
                        End If


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlParameters = sqlParameters & ",ExternalGUID"
                            sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlParameters = sqlParameters & ",UserData"
                            sqlStaticParameters = sqlStaticParameters & ",@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql sever db", ex.Message, "")
            End Try

        Next

        ' Same items-table replacement as in the Access writer, run after every itemsalestax row
        ' on this connection has been written.
        For Each tempItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", tempItemSalesTax.ListID, False)

                sqlStaticParameters = ""
                sqlParameters = ""
                sqlStatement = "INSERT INTO " & "items" & " ( "

                commandSQL = New SqlClient.SqlCommand

                With commandSQL

                    .Parameters.Clear()

                    If tempItemSalesTax.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                        sqlParameters = sqlParameters & "ListID"
                        sqlStaticParameters = sqlStaticParameters & "@ListID"
                    End If

                    If tempItemSalesTax.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", tempItemSalesTax.Name)
                        sqlParameters = sqlParameters & ",FullName"
                        sqlStaticParameters = sqlStaticParameters & ",@FullName"
                    End If

                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlParameters = sqlParameters & ",TableName"
                    sqlStaticParameters = sqlStaticParameters & ",@TableName"

                    If tempItemSalesTax.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        sqlParameters = sqlParameters & ",BarCodeValue"
                        sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                    End If

                    If tempItemSalesTax.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                        sqlParameters = sqlParameters & ",ExternalGUID"
                        sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                    End If

                    sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlStatement

                End With

                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try

        Next

    End Sub
    ''' <summary>
    ''' MySQL writer with the same two passes and statement building as the Access writer, using
    ''' MySqlCommand with @-named parameters on oConnMySQL. Its UPDATE uses the same DBNull rule for
    ''' the reference, barcode and description columns.
    ''' </summary>
    Private Sub MySQLServerPopulate(_itemSalesTaxList As List(Of ItemSalesTax))
        Dim sqlStatement As String = ""
        Dim sqlStaticStatement As String = ""
        Dim sqlParameters As String = ""
        Dim sqlStaticParameters As String = ""

        Dim iCount As Object = 0

        For Each tempItemSalesTax In _itemSalesTaxList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlStatement = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence test and its skip condition match the other writers, so in "del"
                ' mode on an empty table every row is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlStaticStatement = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlStaticStatement, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(tempItemSalesTax.ListID, ""))
                    iCount = commandMySQL.ExecuteScalar()
                End If

                If iCount > 0 Then

                    sqlStatement = "UPDATE " & TableNameDB & " Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL

                        .Parameters.Clear()


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlStatement = sqlStatement & "TimeCreated=@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlStatement = sqlStatement & ",TimeModified=@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlStatement = sqlStatement & ",EditSequence=@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlStatement = sqlStatement & ",Name=@Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",BarCodeValue=@BarCodeValue"

                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlStatement = sqlStatement & ",IsActive=@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_ListID=@ClassRef_ListID"

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ClassRef_FullName=@ClassRef_FullName"


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",ItemDesc=@ItemDesc"

                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlStatement = sqlStatement & ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlStatement = sqlStatement & ",TaxRate=@TaxRate"
                        End If

                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_ListID=@TaxVendorRef_ListID"

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",TaxVendorRef_FullName=@TaxVendorRef_FullName"


                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlStatement = sqlStatement & ",ExternalGUID=@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlStatement = sqlStatement & ",UserData=@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlStatement = sqlStatement & ",LSData=@LSData"
                            End If

                        End If

                        ' The comma left when TimeCreated is empty is removed before the WHERE is
                        ' added, as in the other writers.
                        sqlStatement = sqlStatement.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlStatement = sqlStatement & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sqlParameters = ""
                    sqlStaticParameters = ""
                    sqlStatement = "INSERT INTO " & TableNameDB & " ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL

                        .Parameters.Clear()

                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                            sqlParameters = sqlParameters & "ListID"
                            sqlStaticParameters = sqlStaticParameters & "@ListID"
                        End If


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated))
                            sqlParameters = sqlParameters & ",TimeCreated"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified))
                            sqlParameters = sqlParameters & ",TimeModified"
                            sqlStaticParameters = sqlStaticParameters & ",@TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItemSalesTax.EditSequence)
                            sqlParameters = sqlParameters & ",EditSequence"
                            sqlStaticParameters = sqlStaticParameters & ",@EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItemSalesTax.Name)
                            sqlParameters = sqlParameters & ",Name"
                            sqlStaticParameters = sqlStaticParameters & ",@Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                            sqlParameters = sqlParameters & ",BarCodeValue"
                            sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                        End If


                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItemSalesTax.IsActive))
                            sqlParameters = sqlParameters & ",IsActive"
                            sqlStaticParameters = sqlStaticParameters & ",@IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", tempItemSalesTax.ClassRef_ListID)
                            sqlParameters = sqlParameters & ",ClassRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_ListID"
                        End If

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", tempItemSalesTax.ClassRef_FullName)
                            sqlParameters = sqlParameters & ",ClassRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@ClassRef_FullName"
                        End If


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", tempItemSalesTax.ItemDesc)
                            sqlParameters = sqlParameters & ",ItemDesc"
                            sqlStaticParameters = sqlStaticParameters & ",@ItemDesc"
                        End If


                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlParameters = sqlParameters & ",IsUsedOnPurchaseTransaction"
                            sqlStaticParameters = sqlStaticParameters & ",@IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate))
                            sqlParameters = sqlParameters & ",TaxRate"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxRate"
                        End If


                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID)
                            sqlParameters = sqlParameters & ",TaxVendorRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_ListID"
                        End If

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName)
                            sqlParameters = sqlParameters & ",TaxVendorRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@TaxVendorRef_FullName"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_ListID"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName)
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",@SalesTaxReturnLineRef_FullName"
                        End If


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                            sqlParameters = sqlParameters & ",ExternalGUID"
                            sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItemSalesTax.UserData)
                            sqlParameters = sqlParameters & ",UserData"
                            sqlStaticParameters = sqlStaticParameters & ",@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",@LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL sever db", ex.Message, "")
            End Try

        Next

        ' Items-table pass, as in the other writers: each ListID's row is deleted and inserted
        ' again with FullName, TableName and the optional barcode and GUID.
        For Each tempItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", tempItemSalesTax.ListID, False)

                sqlStaticParameters = ""
                sqlParameters = ""
                sqlStatement = "INSERT INTO " & "items" & " ( "

                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                With commandMySQL

                    .Parameters.Clear()

                    If tempItemSalesTax.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", tempItemSalesTax.ListID)
                        sqlParameters = sqlParameters & "ListID"
                        sqlStaticParameters = sqlStaticParameters & "@ListID"
                    End If

                    If tempItemSalesTax.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", tempItemSalesTax.Name)
                        sqlParameters = sqlParameters & ",FullName"
                        sqlStaticParameters = sqlStaticParameters & ",@FullName"
                    End If

                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlParameters = sqlParameters & ",TableName"
                    sqlStaticParameters = sqlStaticParameters & ",@TableName"

                    If tempItemSalesTax.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", tempItemSalesTax.BarCodeValue)
                        sqlParameters = sqlParameters & ",BarCodeValue"
                        sqlStaticParameters = sqlStaticParameters & ",@BarCodeValue"
                    End If

                    If tempItemSalesTax.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", tempItemSalesTax.ExternalGUID)
                        sqlParameters = sqlParameters & ",ExternalGUID"
                        sqlStaticParameters = sqlStaticParameters & ",@ExternalGUID"
                    End If

                    sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlStatement

                End With

                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Oracle writer with the same two passes, using :name placeholders and OracleParameter objects
    ''' on oConnOracle. Its UPDATE differs from the other writers: every optional column, including
    ''' the reference pairs, BarCodeValue and ItemDesc, is left out when empty instead of being set
    ''' to DBNull, so an emptied value keeps what the row held. IsActive and
    ''' IsUsedOnPurchaseTransaction are bound as their raw text, not as Booleans.
    ''' </summary>
    Private Sub OraclePopulate(_itemSalesTaxList As List(Of ItemSalesTax))
        Dim sqlStatement As String = ""
        Dim sqlStaticStatement As String = ""
        Dim sqlParameters As String = ""
        Dim sqlStaticParameters As String = ""

        Dim iCount As Object = 0

        For Each tempItemSalesTax In _itemSalesTaxList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlStatement = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlStaticStatement = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = :ListID"

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlStaticStatement, oConnOracle)
                    ' OracleParameter names carry no colon; the colon appears only in the SQL
                    ' text. OracleCommand binds by position unless BindByName is set, so
                    ' parameters are added in the order their placeholders appear, with ListID
                    ' last to match the WHERE.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(tempItemSalesTax.ListID, "")))
                    iCount = commandOracle.ExecuteScalar()
                End If

                If iCount > 0 Then

                    sqlStatement = "UPDATE " & TableNameDB & " Set "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle

                        .Parameters.Clear()


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated)))
                            sqlStatement = sqlStatement & "TimeCreated=:TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified)))
                            sqlStatement = sqlStatement & ",TimeModified=:TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempItemSalesTax.EditSequence))
                            sqlStatement = sqlStatement & ",EditSequence=:EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempItemSalesTax.Name))
                            sqlStatement = sqlStatement & ",Name=:Name"
                        End If


                        ' Here an empty barcode leaves the column out of the UPDATE, where the
                        ' other writers set it to DBNull.
                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", tempItemSalesTax.BarCodeValue))
                            sqlStatement = sqlStatement & ",BarCodeValue=:BarCodeValue"
                        End If

                        If tempItemSalesTax.IsActive <> "" Then
                            ' The flag text is bound as is, so the column receives the string from
                            ' the XML, for example "true".
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempItemSalesTax.IsActive))
                            sqlStatement = sqlStatement & ",IsActive=:IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", tempItemSalesTax.ClassRef_ListID))
                            sqlStatement = sqlStatement & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", tempItemSalesTax.ClassRef_FullName))
                            sqlStatement = sqlStatement & ",ClassRef_FullName=:ClassRef_FullName"
                        End If


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", tempItemSalesTax.ItemDesc))
                            sqlStatement = sqlStatement & ",ItemDesc=:ItemDesc"
                        End If

                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsUsedOnPurchaseTransaction", tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlStatement = sqlStatement & ",IsUsedOnPurchaseTransaction=:IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate)))
                            sqlStatement = sqlStatement & ",TaxRate=:TaxRate"
                        End If

                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID))
                            sqlStatement = sqlStatement & ",TaxVendorRef_ListID=:TaxVendorRef_ListID"
                        End If

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName))
                            sqlStatement = sqlStatement & ",TaxVendorRef_FullName=:TaxVendorRef_FullName"
                        End If


                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID))
                            sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_ListID=:SalesTaxReturnLineRef_ListID"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName))
                            sqlStatement = sqlStatement & ",SalesTaxReturnLineRef_FullName=:SalesTaxReturnLineRef_FullName"
                        End If


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", tempItemSalesTax.ExternalGUID))
                            sqlStatement = sqlStatement & ",ExternalGUID=:ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempItemSalesTax.UserData))
                            sqlStatement = sqlStatement & ",UserData=:UserData"
                        End If

                        ' LSData follows the same time comparison as the other writers, and an
                        ' empty time throws here as well.
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBAdded"))
                                sqlStatement = sqlStatement & ",LSData=:LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBUpdated"))
                                sqlStatement = sqlStatement & ",LSData=:LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If tempItemSalesTax.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempItemSalesTax.ListID))
                            sqlStatement = sqlStatement & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else

                    sqlParameters = ""
                    sqlStaticParameters = ""
                    sqlStatement = "INSERT INTO " & TableNameDB & " ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle

                        .Parameters.Clear()

                        If tempItemSalesTax.ListID <> "" Then
                            ' INSERT placeholders use the colon form. Columns and parameters are
                            ' added in the same order, which positional binding needs.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempItemSalesTax.ListID))
                            sqlParameters = sqlParameters & "ListID"
                            sqlStaticParameters = sqlStaticParameters & ":ListID"
                        End If


                        If tempItemSalesTax.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempItemSalesTax.TimeCreated)))
                            sqlParameters = sqlParameters & ",TimeCreated"
                            sqlStaticParameters = sqlStaticParameters & ",:TimeCreated"
                        End If

                        If tempItemSalesTax.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempItemSalesTax.TimeModified)))
                            sqlParameters = sqlParameters & ",TimeModified"
                            sqlStaticParameters = sqlStaticParameters & ",:TimeModified"
                        End If

                        If tempItemSalesTax.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempItemSalesTax.EditSequence))
                            sqlParameters = sqlParameters & ",EditSequence"
                            sqlStaticParameters = sqlStaticParameters & ",:EditSequence"
                        End If

                        If tempItemSalesTax.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempItemSalesTax.Name))
                            sqlParameters = sqlParameters & ",Name"
                            sqlStaticParameters = sqlStaticParameters & ",:Name"
                        End If


                        If tempItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", tempItemSalesTax.BarCodeValue))
                            sqlParameters = sqlParameters & ",BarCodeValue"
                            sqlStaticParameters = sqlStaticParameters & ",:BarCodeValue"
                        End If


                        If tempItemSalesTax.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempItemSalesTax.IsActive))
                            sqlParameters = sqlParameters & ",IsActive"
                            sqlStaticParameters = sqlStaticParameters & ",:IsActive"
                        End If


                        If tempItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", tempItemSalesTax.ClassRef_ListID))
                            sqlParameters = sqlParameters & ",ClassRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",:ClassRef_ListID"
                        End If

                        If tempItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", tempItemSalesTax.ClassRef_FullName))
                            sqlParameters = sqlParameters & ",ClassRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",:ClassRef_FullName"
                        End If


                        If tempItemSalesTax.ItemDesc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", tempItemSalesTax.ItemDesc))
                            sqlParameters = sqlParameters & ",ItemDesc"
                            sqlStaticParameters = sqlStaticParameters & ",:ItemDesc"
                        End If


                        If tempItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsUsedOnPurchaseTransaction", tempItemSalesTax.IsUsedOnPurchaseTransaction))
                            sqlParameters = sqlParameters & ",IsUsedOnPurchaseTransaction"
                            sqlStaticParameters = sqlStaticParameters & ",:IsUsedOnPurchaseTransaction"
                        End If

                        If tempItemSalesTax.TaxRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxRate", Convert.ToDecimal(tempItemSalesTax.TaxRate)))
                            sqlParameters = sqlParameters & ",TaxRate"
                            sqlStaticParameters = sqlStaticParameters & ",:TaxRate"
                        End If

                        If tempItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxVendorRef_ListID", tempItemSalesTax.TaxVendorRef_ListID))
                            sqlParameters = sqlParameters & ",TaxVendorRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",:TaxVendorRef_ListID"
                        End If

                        If tempItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxVendorRef_FullName", tempItemSalesTax.TaxVendorRef_FullName))
                            sqlParameters = sqlParameters & ",TaxVendorRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",:TaxVendorRef_FullName"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnLineRef_ListID", tempItemSalesTax.SalesTaxReturnLineRef_ListID))
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_ListID"
                            sqlStaticParameters = sqlStaticParameters & ",:SalesTaxReturnLineRef_ListID"
                        End If

                        If tempItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnLineRef_FullName", tempItemSalesTax.SalesTaxReturnLineRef_FullName))
                            sqlParameters = sqlParameters & ",SalesTaxReturnLineRef_FullName"
                            sqlStaticParameters = sqlStaticParameters & ",:SalesTaxReturnLineRef_FullName"
                        End If


                        If tempItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", tempItemSalesTax.ExternalGUID))
                            sqlParameters = sqlParameters & ",ExternalGUID"
                            sqlStaticParameters = sqlStaticParameters & ",:ExternalGUID"
                        End If

                        If tempItemSalesTax.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempItemSalesTax.UserData))
                            sqlParameters = sqlParameters & ",UserData"
                            sqlStaticParameters = sqlStaticParameters & ",:UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) = 0 Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBAdded"))
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",:LSData"
                            ElseIf Date.Compare(Date.Parse(tempItemSalesTax.TimeCreated), Date.Parse(tempItemSalesTax.TimeModified)) < 0 Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBUpdated"))
                                sqlParameters = sqlParameters & ",LSData"
                                sqlStaticParameters = sqlStaticParameters & ",:LSData"
                            End If

                        End If

                        sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
            End Try

        Next

        ' Items-table pass for Oracle. It follows the same delete-then-insert order as the other
        ' writers.
        For Each tempItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", tempItemSalesTax.ListID, False)

                sqlStaticParameters = ""
                sqlParameters = ""
                sqlStatement = "INSERT INTO " & "items" & " ( "

                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                With commandOracle

                    .Parameters.Clear()

                    If tempItemSalesTax.ListID <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempItemSalesTax.ListID))
                        sqlParameters = sqlParameters & "ListID"
                        sqlStaticParameters = sqlStaticParameters & ":ListID"
                    End If

                    If tempItemSalesTax.Name <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", tempItemSalesTax.Name))
                        sqlParameters = sqlParameters & ",FullName"
                        sqlStaticParameters = sqlStaticParameters & ",:FullName"
                    End If

                    ' TableName is always bound, here as the third parameter when ListID and Name
                    ' are both present, matching its place in the column list.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", TableNameDB))
                    sqlParameters = sqlParameters & ",TableName"
                    sqlStaticParameters = sqlStaticParameters & ",:TableName"

                    If tempItemSalesTax.BarCodeValue <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", tempItemSalesTax.BarCodeValue))
                        sqlParameters = sqlParameters & ",BarCodeValue"
                        sqlStaticParameters = sqlStaticParameters & ",:BarCodeValue"
                    End If

                    If tempItemSalesTax.ExternalGUID <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", tempItemSalesTax.ExternalGUID))
                        sqlParameters = sqlParameters & ",ExternalGUID"
                        sqlStaticParameters = sqlStaticParameters & ",:ExternalGUID"
                    End If

                    sqlStatement = sqlStatement & sqlParameters & " ) VALUES ( " & sqlStaticParameters & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sqlStatement

                End With

                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempItemSalesTax.ListID & ". " & sqlStatement & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Parses an XML reply and appends one ItemSalesTax for each ItemSalesTaxRet element to the
    ''' given list. The reply is _Response when it is given, otherwise gResponse. _AddRs and _ModRs
    ''' choose which response element must be present, and _AddRs wins if both are set. Nothing is
    ''' parsed unless that element exists and gStatusCode is zero or more, so the caller's status
    ''' has to be set first.
    ''' </summary>
    Private Sub WalkItemSalesTaxQueryRs(_itemSalesTaxList As List(Of ItemSalesTax), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)

        Try

            If gCancel Then
                Exit Sub
            End If

            Dim doc As New XmlDocument

            ' An empty _Response means "use gResponse", so a caller can't ask to parse an empty
            ' string. LoadXml throws on text that isn't well-formed XML, and the handler below
            ' logs it.
            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If

            Dim response As XmlNodeList

            ' The three element names are checked only for presence; the records themselves are
            ' collected in the same way for all three kinds of reply.
            If _AddRs Then
                response = doc.GetElementsByTagName("ItemSalesTaxAddRs")
            ElseIf _ModRs Then
                response = doc.GetElementsByTagName("ItemSalesTaxModRs")
            Else
                response = doc.GetElementsByTagName("ItemSalesTaxQueryRs")
            End If


            If response.Count > 0 Then

                gResponseNode = response.Item(0)

                ' Convert.ToInt32 throws on an empty or non-numeric gStatusCode. The handler then
                ' logs and records the error, and the list is left as it was.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' An XPath that starts with // searches the whole document from its root, not
                    ' just below gResponseNode, so every ItemSalesTaxRet in the reply is
                    ' collected.
                    Dim itemSalesTaxQueryRsNodeList As XmlNodeList = gResponseNode.SelectNodes("//ItemSalesTaxRet")

                    'Now, walk each ItemSalesTaxRet node to pull the data.
                    Dim i As Integer

                    ' A cancel between records leaves the records already parsed in the list.
                    For i = 0 To itemSalesTaxQueryRsNodeList.Count - 1

                        If gCancel Then
                            Exit Sub
                        End If

                        Dim itemSalesTaxRetNode As XmlNode = itemSalesTaxQueryRsNodeList.Item(i)

                        WalkItemSalesTaxRet(itemSalesTaxRetNode, _itemSalesTaxList)

                    Next
                End If

            End If

        Catch ex As Exception
            ' Errors are logged and recorded, and the caller carries on with whatever the list
            ' holds. Nothing tells the caller that parsing stopped early.
            glog.LogEntry(gError, "Error Parsing ItemSalesTax Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxQueryRs", ex.Message, "")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Copies one ItemSalesTaxRet node into a new ItemSalesTax and appends it. Every element is
    ''' optional: a missing one leaves its property untouched, and the reference pairs are read only
    ''' when their parent element exists. Apart from the two times, values are kept as the element's
    ''' text, and the writers convert them to dates, Booleans and decimals. UserData and Operation
    ''' are never set here.
    ''' </summary>
    Private Sub WalkItemSalesTaxRet(ItemSalesTaxRet As XmlNode, _itemSalesTaxList As List(Of ItemSalesTax))


        Try

            If gCancel Then
                Exit Sub
            End If

            ' A Nothing node adds no record.
            If ItemSalesTaxRet Is Nothing Then
                Exit Sub
            End If


            Dim tempItemSalesTax As New ItemSalesTax

            With tempItemSalesTax

                If Not ItemSalesTaxRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = ItemSalesTaxRet.SelectSingleNode("./ListID").InnerText

                ' Both times pass through DateTimeFromQBToDB before they are stored. The populate methods
                ' later feed them to Convert.ToDateTime and Date.Parse, so the stored text has to
                ' be readable by both.
                If Not ItemSalesTaxRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemSalesTaxRet.SelectSingleNode("./TimeCreated").InnerText)

                If Not ItemSalesTaxRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(ItemSalesTaxRet.SelectSingleNode("./TimeModified").InnerText)

                If Not ItemSalesTaxRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ItemSalesTaxRet.SelectSingleNode("./EditSequence").InnerText

                If Not ItemSalesTaxRet.SelectSingleNode("./Name") Is Nothing Then .Name = ItemSalesTaxRet.SelectSingleNode("./Name").InnerText

                If Not ItemSalesTaxRet.SelectSingleNode("./BarCodeValue") Is Nothing Then .BarCodeValue = ItemSalesTaxRet.SelectSingleNode("./BarCodeValue").InnerText

                If Not ItemSalesTaxRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = ItemSalesTaxRet.SelectSingleNode("./IsActive").InnerText

                ' A ClassRef element without a ListID or FullName child leaves the matching
                ' property unset. The other reference pairs work the same way.
                If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef") Is Nothing Then

                    If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = ItemSalesTaxRet.SelectSingleNode("./ClassRef/ListID").InnerText

                    If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = ItemSalesTaxRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If

                If Not ItemSalesTaxRet.SelectSingleNode("./ItemDesc") Is Nothing Then .ItemDesc = ItemSalesTaxRet.SelectSingleNode("./ItemDesc").InnerText

                If Not ItemSalesTaxRet.SelectSingleNode("./IsUsedOnPurchaseTransaction") Is Nothing Then .IsUsedOnPurchaseTransaction = ItemSalesTaxRet.SelectSingleNode("./IsUsedOnPurchaseTransaction").InnerText

                ' TaxRate is stored as the raw text; Convert.ToDecimal reads it only when a writer
                ' binds it.
                If Not ItemSalesTaxRet.SelectSingleNode("./TaxRate") Is Nothing Then .TaxRate = ItemSalesTaxRet.SelectSingleNode("./TaxRate").InnerText

                If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef") Is Nothing Then

                    If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/ListID") Is Nothing Then .TaxVendorRef_ListID = ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/ListID").InnerText

                    If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/FullName") Is Nothing Then .TaxVendorRef_FullName = ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/FullName").InnerText
                End If

                If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef") Is Nothing Then

                    If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/ListID") Is Nothing Then .SalesTaxReturnLineRef_ListID = ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/ListID").InnerText

                    If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/FullName") Is Nothing Then .SalesTaxReturnLineRef_FullName = ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/FullName").InnerText
                End If

                If Not ItemSalesTaxRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ItemSalesTaxRet.SelectSingleNode("./ExternalGUID").InnerText

            End With

            ' The record is added only after every field has been read. An exception in between
            ' drops the record, and the handler below logs it.
            _itemSalesTaxList.Add(tempItemSalesTax)
        Catch ex As Exception
            ' Only the exception message is logged, without the record's ListID. The remaining
            ' records are still parsed by the caller's loop.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxRet", ex.Message, "")
        End Try

    End Sub

End Class
