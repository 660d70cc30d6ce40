' Moves QuickBooks item-subtotal list records between QuickBooks and a relational database, in
' both directions. Populate and RefreshFromQB send qbXML queries through module-level helpers,
' parse the returned ItemSubtotalRet nodes into ItemSubtotal objects with WalkItemSubtotalQueryRs,
' and pass the list to SendResponseToDatabase. That method upserts each record into itemsubtotal
' and rewrites its row in the items table, for Access, SQL Server or Azure, MySQL or Oracle. Large
' populates are fetched in iterator blocks, either one after another or with a producer thread
' filling a locked queue that the calling thread drains. UpdateQB reads rows flagged for refresh,
' update, add or delete from the database, replays each one against QuickBooks, and writes
' QuickBooks' answer back. Most state travels through module-level globals such as gResponse,
' gStatusCode, gRetCount, gCancel and the open connections, so the helpers must be called in the
' order each method uses them.
Imports System.Data.OleDb
Imports System.Xml
Imports System.Threading

Public Class ItemSubtotals
    'local variable to hold collection
    Public itemSubtotalList As List(Of ItemSubtotal)
    ''' <summary>
    ''' Holds the rows UpdateQB reads from the database for replay to QuickBooks. It is rebuilt on
    ''' each UpdateQB call and filled in the order of the refresh, update, add and delete queries,
    ''' which is also the order the rows are processed in.
    ''' </summary>
    Public itemSubtotalListToUpd As List(Of ItemSubtotal)

    ''' <summary>
    ''' Table name passed to every QuickBooks request helper and to the count, trace and NewError
    ''' calls. WalkItemSubtotalQueryRs also uses it to build the XPath //ItemSubtotalRet that finds
    ''' each record in a response.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSubtotal"
    ''' <summary>
    ''' Database table name used for table creation, row deletes and operation-field updates. The
    ''' SQL text in the four populate routines spells out the same itemsubtotal name literally, so a
    ''' rename has to change both places.
    ''' </summary>
    Public Const TableNameDB As String = "itemsubtotal"
    ''' <summary>
    ''' Enumeration value passed together with TableNameQB to the count, request and iterator
    ''' helpers, so they know which QuickBooks list they are querying.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ItemSubtotal
    ''' <summary>
    ''' Public capability flags stating that insert, update, delete, full populate and refresh are
    ''' all permitted for this table.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Running count of records QuickBooks has returned so far in a block populate. It is reset to
    ''' 0 when a block run starts and compared with gtotalRecord to decide when to stop. In the
    ''' threaded path only the retrieval thread adds to it.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Progress text for the user interface, raised before each phase and once for every record
    ''' written to the database.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Carries a running count and a total. While populating these are the records written so far
    ''' against gtotalRecord. During UpdateQB they are the QuickBooks successes against the planned
    ''' delete, add or update count for the table.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when gCancel is found set, and also when the database connection cannot be opened, so
    ''' handlers see both as the run being stopped.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Raw qbXML responses from the retrieval thread. Each one is enqueued, then peeked and
    ''' dequeued straight away on that same thread for parsing.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed blocks passed from GetRecordsFromQb to PopulateBlockMultiThreat. Both sides take a
    ''' SyncLock on this queue object around Enqueue and Dequeue.
    ''' </summary>
    Private mItemSubtotalParsedQueue As New Queue(Of List(Of ItemSubtotal))

    ''' <summary>
    ''' Creates both lists empty so the public fields are not Nothing before any populate or update
    ''' runs.
    ''' </summary>
    Public Sub New()
        itemSubtotalList = New List(Of ItemSubtotal)()
        itemSubtotalListToUpd = New List(Of ItemSubtotal)()
    End Sub

    ''' <summary>
    ''' Fetches item subtotals from QuickBooks with only the Name element requested, by sending the
    ''' query with an IncludeRetElement filter. The walk fills only the properties whose elements
    ''' appear in the response, so the other properties keep whatever a new ItemSubtotal holds.
    ''' Cancellation, an empty table, an empty response or status -1 all return an empty list rather
    ''' than Nothing. Nothing is written to the database.
    ''' </summary>
    Public Function GetItemSubTotalsNameFromQB() As List(Of ItemSubtotal)
        Dim filter As New List(Of String)
        Try
            ' Reset first so every early return hands back an empty list instead of records left
            ' from an earlier call.
            itemSubtotalList = New List(Of ItemSubtotal)()
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between network steps. When it is set, CancelEvent is raised and
            ' the list is returned as it stands, which is empty at this point.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return itemSubtotalList
            End If
            ' The count comes back as a string in gRetCount. A value of "0" skips the query
            ' entirely and drops to the status-message check below, where it is logged as a
            ' warning.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
                'ItemSubtotal table is empty.
            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item SubTotals name...")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return itemSubtotalList
                End If
                filter.Add("Name")
                ' IncludeRetElement tells QuickBooks to return only the listed elements, here Name
                ' alone, which keeps the response small for a name lookup.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", filter)
                RaiseEvent StatusEvent("QuickBooks Queried: Item SubTotals name retrieved")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return itemSubtotalList
                End If
                ' An empty gResponse is treated as a failed request. The status message is logged
                ' and an empty list is returned without parsing.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                    Return itemSubtotalList
                Else
                    ' The branches below test gStatusCode, and GetAttributes runs first so that
                    ' value reflects this response.
                    GetAttributes(TableNameQB)
                    ' Status -1 is handled as an error and "0" as success. Any other code leaves
                    ' this If without returning and continues to the message check after it.
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                        Return New List(Of ItemSubtotal)()
                    ElseIf gStatusCode = "0" Then
                        WalkItemSubtotalQueryRs(itemSubtotalList)
                        Return itemSubtotalList
                    End If
                End If
            End If

            ' Compared with the exact text QuickBooks returns when nothing matches. That case is
            ' only a warning. Any other message is logged as an error, but the (empty) list is
            ' still returned.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSubtotal is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemSubtotalList
            Else
                glog.LogEntry(gError, "Error GetItemSubTotalsNameFromQB  ItemSubtotal   Table. " & gStatusMessage, gMyName, False)
            End If
            Return itemSubtotalList

        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemSubTotalsNameFromQB ItemSubtotal  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error GetItemSubTotalsNameFromQB ", ex.Message, "")
            Return itemSubtotalList
        End Try
    End Function

    'Populates the table in the database based on the corresponding QuickBooks table. The object type is paired with the corresponding QuickBooks table
    Public Function Populate() As Boolean
        ' Chooses between one query and block retrieval. When the record count is above
        ' gTask.AmountRecordsPerQuery, it hands off to PopulateBlock, or to
        ' PopulateBlockMultiThreat when gPopulateMultiThreading is set, and returns their result.
        ' Otherwise a single request fetches everything, the target table is prepared, and the
        ' whole list is written with one SendResponseToDatabase call. It returns False on
        ' cancellation, an empty response, status -1, no connection or an exception. A zero count
        ' or any other status returns True.
        Try

            glog.LogEntry(gInfo, "Populating ItemSubtotal Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemSubtotal Table.")
            gRecordSent = 0   'counts the total records actually sent to QuickBooks
            itemSubtotalList = New List(Of ItemSubtotal)()
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancelling before the count query returns False without touching QuickBooks or the
            ' database.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the count as a string in gRetCount. A value that
            ' Int32.TryParse cannot read skips the block decision and falls through to the
            ' single-request path.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
                'ItemSubtotal table is empty.
            Else
                ' Example: with AmountRecordsPerQuery at 500, a count of 1200 is greater than 500
                ' and goes to block retrieval. A count of exactly 500 stays on the single-request
                ' path, because the test is strictly greater than.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading = True Then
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
                ' One request for the whole table. The response lands in gResponse, which
                ' GetAttributes and WalkItemSubtotalQueryRs then read.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response returns False before any table preparation, so a failed query
                ' leaves the existing rows untouched.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    GetAttributes(TableNameQB)

                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                        Return False
                    ElseIf gStatusCode = "0" Then
                        TracePopulateSave(TableNameQB, "")
                        ' No response string is passed here, so the walk parses gResponse
                        ' directly.
                        WalkItemSubtotalQueryRs(itemSubtotalList)
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If

                        'create the table only when populate is called and there's records to send back. 
                        If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                            ' In "del" append mode with gTableHasRecords False, the table is
                            ' either recreated from scratch or emptied, depending on
                            ' gCreateTablesFromScratch. In any other mode the existing rows stay
                            ' in place and the write goes on top of them.
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If

                        ' Opened after the table is prepared and before the write, because the
                        ' populate routines use the global connection objects directly.
                        If OpenDatabaseConnection() = False Then
                            glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' gtotalRecord is reset to the parsed count so RecordEvent totals match
                        ' the list actually being written, and gRecordSent restarts at 0 for the
                        ' same reason.
                        gtotalRecord = itemSubtotalList.Count
                        gRecordSent = 0
                        ' SendResponseToDatabase logs its own errors and does not rethrow. A True
                        ' result here means the write was attempted, not that every row was
                        ' stored.
                        SendResponseToDatabase(itemSubtotalList)
                        Return True
                    End If
                End If
            End If
            ' Reached when the count was 0 or the status code was neither -1 nor 0. Both cases
            ' return True. The message only decides which warning text goes to the log.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSubtotal is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate ItemSubtotal Table. " & gStatusMessage, gMyName, False)
            End If
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemSubtotal  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

    ''This function uses a queue of responses from QB to process the response and send it to the database concurrently. 
    Private Function PopulateBlockMultiThreat()
        Dim temp As String = ""
        ' Starts from the count GetRecordCount gave Populate and drops by AmountRecordsPerQuery
        ' for each dequeued block. Example: 2500 records at 1000 per query reach -500 after the
        ' third block. That satisfies the first part of the exit test, and the loop then ends once
        ' the thread has finished and the queue is empty.
        Dim remainingRecords As Integer = gtotalRecord
        ' Runs retrieval and writing in parallel. A background thread fetches and parses blocks
        ' into mItemSubtotalParsedQueue, while this thread prepares the table, opens the
        ' connection and writes each block as it arrives. The function declares no return type, so
        ' it returns an Object that Populate hands back as its Boolean result.
        Try
            'Resetting the queue of the responses from QB that is going to be used here
            mResponseQueue = New Queue(Of String)()
            ' Fresh queues for each run, so blocks from an earlier run are not written again.
            mItemSubtotalParsedQueue = New Queue(Of List(Of ItemSubtotal))

            ' mRecordCount is shared with GetRecordsFromQb and must be zero before the thread
            ' starts, because the thread adds each block's count to it.
            mRecordCount = 0
            itemSubtotalList = New List(Of ItemSubtotal)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'create the table only when populate is called and there's records to send back. 
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            'Thread to get the records from QB
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            ' Started before the connection is opened, so QuickBooks requests overlap the database
            ' setup. The database writes stay on the calling thread.
            QbRecordRetrieval.Start()

            ' Every block write below goes through this one connection from the calling thread.
            ' The retrieval thread never touches the database connection.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            While True
                If gCancel = True Then
                    ' Abort raises a thread-abort exception in the retrieval thread. That thread's
                    ' Catch recognises the abort message and logs nothing.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Nothing has been parsed yet, so poll again without writing anything. Once the
                ' retrieval thread has ended and its last block is taken, the loop ends.
                If Not QbRecordRetrieval.IsAlive AndAlso mItemSubtotalParsedQueue.Count = 0 Then Exit While
                If mItemSubtotalParsedQueue.Count = 0 Then
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Decremented once per block rather than per record, so it counts down in steps of
                ' AmountRecordsPerQuery whatever size the block actually was.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery

                ' Locked because the retrieval thread may be enqueuing on the same queue at the
                ' same moment.
                SyncLock mItemSubtotalParsedQueue
                    itemSubtotalList = mItemSubtotalParsedQueue.Dequeue
                End SyncLock
                ' gRecordSent is not reset between blocks, so RecordEvent reports overall progress
                ' across every block of the run.
                SendResponseToDatabase(itemSubtotalList)
                itemSubtotalList = New List(Of ItemSubtotal)()
                ' This check and the one at the top of the loop can each end the run. Whichever
                ' condition is met first stops it.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemSubtotalParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSubtotal  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''Function uses by the stack method.
    ''This function connects to QuickBooks using an iterator, get the records and store them into a queue. This function also handles the error in case the connection to 
    ''quickBooks are to long. It uses multi-threading to pass the queue into the database and get QuickBooks in parallel.
    Private Sub GetRecordsFromQb()
        ' Producer for PopulateBlockMultiThreat, run on its own thread. The first
        ' GetRecordAndDataStart call, with True and an empty id, starts a QuickBooks iterator.
        ' Each later call, with False and gIteratorID, continues it. Every block is parsed at once
        ' and enqueued under the queue lock, including an empty final block. This local list hides
        ' the itemSubtotalList field, so the consumer's field is not touched here.
        Dim itemSubtotalList As New List(Of ItemSubtotal)

        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The response is queued and then immediately peeked and dequeued, so the raw queue
            ' holds it only until it is parsed.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first block's count plus what the iterator reports as remaining.
            ' Example: 1000 returned with 1500 remaining gives 2500. This replaces the estimate
            ' Populate stored in gtotalRecord.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            ' Counts the first block. The loop below continues while this stays below the total.
            mRecordCount = CInt(gRetCount)
            ' TracePopulateSave receives the raw response text here, whereas PopulateBlock passes
            ' the running record count.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' The dequeued string is passed explicitly, and WalkItemSubtotalQueryRs prefers a
            ' non-empty argument over gResponse.
            WalkItemSubtotalQueryRs(itemSubtotalList, mResponseQueue.Dequeue)
            SyncLock mItemSubtotalParsedQueue
                mItemSubtotalParsedQueue.Enqueue(itemSubtotalList)
            End SyncLock
            itemSubtotalList = New List(Of ItemSubtotal)
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' Cancelling here simply ends the thread. The consumer then sees the thread is no
            ' longer alive, or reacts to gCancel itself.
            If gCancel = True Then
                Return
            End If
            ' Each continuation adds its gRetCount, so the loop stops once the returned counts
            ' reach the total from the first call, or when a block comes back empty.
            While mRecordCount < gtotalRecord
                'Go out the for look is cancel is true
                If gCancel = True Then
                    Return
                End If
                'If the number of response to be processed is greater than 10 the thread will sleep for 100 milliseconds.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Continues the same iterator, so gIteratorID must still hold the id that the
                ' earlier iterator call used.
                Call GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                itemSubtotalList = New List(Of ItemSubtotal)()
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemSubtotalQueryRs(itemSubtotalList, mResponseQueue.Dequeue)
                SyncLock mItemSubtotalParsedQueue
                    mItemSubtotalParsedQueue.Enqueue(itemSubtotalList)
                End SyncLock
                ' Added after the block is enqueued, so an empty block with count 0 is still
                ' queued as an empty list before the exit below. The consumer then writes nothing
                ' for it.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' Aborts requested by the consumer, and errors raised after cancellation, are not
            ' logged. Any other exception is logged and recorded. In every case the thread then
            ' ends, which the consumer detects through IsAlive.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSubtotal  Table. " & ex.Message, gMyName, False)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            End If
        End Try
    End Sub

    'Called as part of the popultate function. It retrieves the records from QuickBooks based on the specified stack size (AmountRecordPerQuery).
    'Retrieves the records from QuickBooks based on the specified stack size (AmountRecordPerQuery). Once the records are retrieved then the response is sent to the database at the same time
    'calling the QuickBooks again to keep the process running faster. This process is happening consecutively.
    Private Function PopulateBlock() As Boolean
        ' Sequential block retrieval on the calling thread: fetch a block, write it, then fetch
        ' the next, until mRecordCount reaches the total or a block comes back empty. The table is
        ' prepared and the connection opened only after the first block has been fetched and
        ' parsed.
        Try
            gRecordSent = 0   'counts the total records actually sent to QuickBooks by the application
            ' mRecordCount restarts at 0. gtotalRecord keeps the estimate from Populate until the
            ' first block replaces it.
            mRecordCount = 0

            itemSubtotalList = New List(Of ItemSubtotal)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancelling before the first iterator call returns False with the table and database
            ' untouched.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")   'get the first block of records, get the record count returned and the remaining count

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkItemSubtotalQueryRs(itemSubtotalList)  'fill in the item subtotal collection with the first block of records

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'create the table only when populate is called and there's records to send back. 
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                ' The same table preparation as in Populate. It is done after the first block, so
                ' a failure or cancellation during that fetch leaves the table unchanged.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(itemSubtotalList)     'send the table data to the database. This method should NOT open the database connection

            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)  'the total number of records to get is... returned + remaining
            ' mRecordCount becomes the size of the first block. gtotalRecord is set only after the
            ' first write, so RecordEvent for the first block uses the total Populate parsed from
            ' the count query.
            mRecordCount += CInt(gRetCount)

            ' The trace detail is the running record count as text, written once after each block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord    'keep getting records until you get them all
                itemSubtotalList = New List(Of ItemSubtotal)()   'clear out the item subtotals before each qbXMLDoc
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)  'get another block of records

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                mRecordCount += CInt(gRetCount)              'add to total number of records already got
                If CInt(gRetCount) = 0 Then Exit While        'an empty block ends the loop

                WalkItemSubtotalQueryRs(itemSubtotalList)  'fill in the item subtotal collection with the next block of items
                'send new records to database send the table data to the database. 

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gRecordSent is not reset between blocks, so progress counts across the whole
                ' table rather than per block.
                SendResponseToDatabase(itemSubtotalList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemSubtotal  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False

        End Try
    End Function

    'Called as part of the refresh function. It retrieves the records from the database.
    Public Function RefreshFromQB() As Boolean
        ' Incremental refresh. It first applies QuickBooks deletions to the database through
        ' HandlesDeletedListFromQB, then asks QuickBooks for changed records through
        ' SendRequestToQB_RefreshOperation and upserts them. It returns True only when the refresh
        ' response has status 0. An unchanged table, an empty response and errors all return
        ' False, and only the log level differs between them.
        Try
            glog.LogEntry(gInfo, "Refreshing ItemSubtotal Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemSubtotal Table.")
            gRecordSent = 0   'counts the total records actually sent to QuickBooks
            itemSubtotalList = New List(Of ItemSubtotal)()

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            HandlesDeletedListFromQB()  'When Refresh database run it checks if it needs to deleted records from the database that have been manually deleted on quickbooks first. 

            ' Runs whether or not the deletion step succeeded, because HandlesDeletedListFromQB
            ' catches its own errors. Which records count as changed is decided inside
            ' SendRequestToQB_RefreshOperation.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response or status -1 returns False before any upsert, even though
            ' deletions may already have been applied by the step above.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                Return False
            Else
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TraceRefreshSave(TableNameQB)
                    ' Parses gResponse through the ItemSubtotalQueryRs element, the same as a
                    ' populate.
                    WalkItemSubtotalQueryRs(itemSubtotalList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is set to this response's size, so progress events run from 1 up
                    ' to the number of changed records.
                    gtotalRecord = itemSubtotalList.Count
                    gRecordSent = 0   'counts the total records actually sent to Database
                    SendResponseToDatabase(itemSubtotalList)   'send the item collection to the database
                    Return True
                End If
            End If
            ' Two exact texts are treated as "nothing changed": the plain QuickBooks message and a
            ' version prefixed with the table name. Both log at info level and still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ItemSubtotal table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "ItemSubtotal table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ItemSubtotal table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemSubtotal table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    'Sync QB to DB. This function handles the deleted records from QuickBooks to the Database when using the refresh database feature.
    Private Sub HandlesDeletedListFromQB()
        ' Queries QuickBooks for deleted list records of this type and parses them into
        ' gListDeletedRetList. Then, depending on two independent settings, it removes the
        ' matching rows from the database, sends the deletion records to the database, or both.
        ' Any exception is logged and swallowed so the refresh can continue.
        Try
            Call SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            Call GetAttributesListDeleted()
            ' Only status "0" proceeds. Any other status leaves the database untouched.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim recordDeleted As Boolean = True 'Just used this variable for not writing the log twice for the same table in the log file
                    ' Each deleted ListID is removed both from the items table and from
                    ' itemsubtotal, matching the pair of rows the populate routines write for
                    ' every record.
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        'Delete the record from the items table as well
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted = True Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted", False)
                        End If
                    Next
                End If
                ' Independent of the delete setting. With both settings on, the rows are deleted
                ' and the deletion records are also sent to the database.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        'send response to database
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemSubtotal table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    'Sync DB to QB. Operation is based on what the user wants to do with the recordset. ie. Delete, Add, Refresh or Update
    Public Function UpdateQB() As Boolean
        ' Replays database-side changes to QuickBooks. Rows marked for refresh, update, add and
        ' delete are read into itemSubtotalListToUpd, then processed one at a time in list order,
        ' each dispatched by its own Operation value. A failure on one row is logged and the loop
        ' moves on. Cancellation stops the run with False. Once the loop finishes it returns True,
        ' whatever the individual results were.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemSubtotal table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemSubtotal table.")
            gRecordSent = 0   'counts the total fields actually updated to QuickBooks
            ' Used as the request ID for add and modify XML. It grows by one for every row, so the
            ' ID is the row's position. Example: the third row gets 3 even when the first two were
            ' deletes.
            Dim icount As Integer = 1   'Just a counter it is not used per say
            ' One request/response pair is collected per add, modify or delete attempt, keyed by
            ' ListID. The lists are recreated for each run so pairs from earlier runs are not
            ' mixed in.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))
            itemSubtotalListToUpd = New List(Of ItemSubtotal)()

            'Each class needs to set this parameters
            'Retrieving Refresh Records from database
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A Nothing reader means there is nothing to read for that operation. Each reader is
            ' closed before the next query reuses the shared dataReaderObject variable. The same
            ' pattern repeats for all four operation queries.
            If dataReaderObject IsNot Nothing Then
                Dim tempItemSubtotal As ItemSubtotal
                While dataReaderObject.Read
                    tempItemSubtotal = New ItemSubtotal()
                    ' SetDataFromDB is the only code that fills these objects before dispatch, so
                    ' the Operation and ListID tested below come from the database row.
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                End While
                'Close the data reader
                dataReaderObject.Close()
            End If

            'Retrieving Update Records from database
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempItemSubtotal As ItemSubtotal
                While dataReaderObject.Read
                    tempItemSubtotal = New ItemSubtotal()
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                End While
                'Close the data reader
                dataReaderObject.Close()
            End If

            'Retrieving Add Records from database
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempItemSubtotal As ItemSubtotal
                While dataReaderObject.Read
                    tempItemSubtotal = New ItemSubtotal()
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                End While
                'Close the data reader
                dataReaderObject.Close()
            End If

            'Retrieving Delete Records from database
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempItemSubtotal As ItemSubtotal
                While dataReaderObject.Read
                    tempItemSubtotal = New ItemSubtotal()
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                End While
                'Close the data reader
                dataReaderObject.Close()
            End If

            ' Cancellation is checked once after loading all rows, and again after each row is
            ' processed.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The planned counts used in progress events come from the table entry named by
            ' gCurrentTableNameDB, not from TableNameDB. That global has to point at this table
            ' when UpdateQB runs.
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount

            For Each tempItemSubtotal In itemSubtotalListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals read by the operation methods.
                    ' RefreshRecords queries by gIDKEYUpdating, and the refresh paths copy
                    ' gUserData onto the record they write back.
                    gIDKEYUpdating = tempItemSubtotal.ListID
                    gUserData = tempItemSubtotal.UserData    'the new way of getting qbid.  put it in the userdata, and we get it back on the response

                    ' The four Ifs are independent. An Operation value that matches none of them
                    ' is skipped without a log entry, and icount still advances.
                    If tempItemSubtotal.Operation = "delete" Then
                        DeleteRecords(tempItemSubtotal)
                    End If
                    If tempItemSubtotal.Operation = "add" Then
                        AddRecords(tempItemSubtotal, icount)
                    End If
                    If tempItemSubtotal.Operation = "update" Then
                        ModRecords(tempItemSubtotal, icount)
                    End If
                    If tempItemSubtotal.Operation = "refresh" Then
                        RefreshRecords(tempItemSubtotal)
                    End If
                    icount = icount + 1
                Catch ex As Exception
                    icount = icount + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemSubtotal table. ListID:" & tempItemSubtotal.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemSubtotal table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    'Sync DB to QB. Refresh record in the the Database table based on the recent data in QuickBooks. pass the list id by query by listid
    Private Sub RefreshRecords(ByVal _tempItemSubtotal As ItemSubtotal)
        ' Re-reads one record from QuickBooks by ListID, upserts it, and marks the row's operation
        ' field as Refreshed. The ListID comes from gIDKEYUpdating, which UpdateQB sets to this
        ' row's ListID.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs both a severity other than "Error" and a non-empty response. First
            ' below throws if the response held no ItemSubtotalRet, and the Catch logs that.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemSubtotalList = New List(Of ItemSubtotal)
                WalkItemSubtotalQueryRs(itemSubtotalList, gResponse)
                'Send Response to Database
                itemSubtotalList.First.UserData = gUserData
                SendResponseToDatabase(itemSubtotalList)
                gOperationResult = "Refreshed"
                ' Marks the row using the ListID parsed from the response.
                SetOperationFieldListID(TableNameDB, itemSubtotalList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match result is logged as a warning and then also as an error, and is
                ' recorded with NewError.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemSubtotal is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemSubtotal Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemSubtotal table. ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sync DB to QB. Delete the record from QuickBooks based on what already deleted from the database. This will happen only when the update database event runs.
    Private Sub DeleteRecords(ByVal _tempItemSubtotal As ItemSubtotal)
        ' Deletes one record in QuickBooks by ListID, logs the request/response pair, and on
        ' success may also remove the database row. In trial mode nothing is sent and only a
        ' warning is logged.
        Try
            ' The trial check comes first, so in trial mode no request is sent and no
            ' request/response pair is logged.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteListRecordFromQB(_tempItemSubtotal.ListID, TableNameQB)

            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
            ' The stored response is gResponse with gResponseQBError appended, so the log keeps
            ' both the QuickBooks reply and any error text.
            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gResponse & gResponseQBError))

            ' Status code "0" is the only success test here, whereas add and modify test the
            ' severity.
            If gStatusCode = "0" Then
                GlobalVariable.gRecordDeleted = GlobalVariable.gRecordDeleted + 1
                RaiseEvent RecordEvent(GlobalVariable.gRecordDeleted, GlobalVariable.gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemSubtotal.ListID, gMyName, False)
                ' With gRefreshDatabase off, only QuickBooks changes and the database row stays as
                ' it was.
                If GlobalVariable.gRefreshDatabase = True Then
                    DeleteListRecordFromDB(TableNameDB, _tempItemSubtotal.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemSubtotal.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    'Should not remove the record from the sync table if you don't refresh it from here
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemSubtotal. Record: " & _tempItemSubtotal.ListID & ". " & gStatusMessage, gMyName, False)
                ' The operation field is set to Error only when gSetOperationFieldToResult is on.
                ' Otherwise the failure shows only in the log and the error records.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            'Don't send message to the database because it send the message already, only if this fails
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemSubtotal table. ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sync DB to QB. Add record to QuickBooks from database
    Private Sub AddRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)
        ' Sends one database row to QuickBooks as an add request. The steps are: validate, build
        ' the header, body and footer into gXmlBuilder, send, and read the Add response status.
        ' _requestID becomes the request ID in the header. On success with gRefreshDatabase on,
        ' the local row is replaced by QuickBooks' version, which carries the ListID QuickBooks
        ' assigned.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim errormessage As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the row can be sent, and a
            ' message otherwise. A message skips the request, and the failure is recorded in the
            ' Else branch below.
            errormessage = _tempItemSubtotal.CheckBeforeSend_AddRq
            If errormessage = "" Then
                'build table header
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'call function to create the xml file
                errormessage = _tempItemSubtotal.BuildXml_AddRq()
                If errormessage <> "" Then
                    ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                    ' error) ends the add before anything is sent, and marks the row as a failed
                    ' add.
                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, errormessage))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If
                'build table footer
                BuildXmlTableFooterAddRq(TableNameQB)
                'send request to QuickBooks
                gResponse = gXmlBuilder.NewSendRequest
                ' The status tests below read the globals after this call, so it has to follow
                ' NewSendRequest.
                GetAttributesFromAddRs(TableNameQB)
                ' A provisional value. Each SetOperationFieldListID call below is preceded by its
                ' own assignment, so this value survives only when none of those calls is made.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'add request and response for the database
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                ' Logged before the status test, so failed sends are recorded as well.
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gResponse))
                'Check the status on the response. Specially look for a status Code other than 0
                ' The count grows only for adds QuickBooks accepted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Counts accepted adds. RecordEvent reports that count against the planned
                    ' insert count for the table.
                    GlobalVariable.gRecordAdded = GlobalVariable.gRecordAdded + 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)

                    If GlobalVariable.gRefreshDatabase = True Then
                        'Delete the record in database first then get the record from QuickBooks and insert it into the database
                        DeleteListRecordFromDB(TableNameDB, _tempItemSubtotal.ListID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Replace the record using the response received from QuickBooks at the moment of the ADD
                        itemSubtotalList = New List(Of ItemSubtotal)
                        ' True selects the ItemSubtotalAddRs element. Its ItemSubtotalRet carries
                        ' QuickBooks' ListID, EditSequence and timestamps, and it is written back
                        ' as the record's new row under the QuickBooks ListID.
                        WalkItemSubtotalQueryRs(itemSubtotalList, gResponse, True)
                        'Send Response to Database
                        itemSubtotalList.First.UserData = gUserData
                        SendResponseToDatabase(itemSubtotalList)
                        gOperationResult = "Added"
                        ' Marked with the new ListID, because the row under the database's own
                        ' ListID was just deleted.
                        SetOperationFieldListID(TableNameDB, itemSubtotalList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a refresh, the row keeps its database-side ListID, and it is
                        ' marked Added only when gSetOperationFieldToResult is on.
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)

                        End If
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemSubtotal. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Rows that fail validation are logged with the validation message as the
                ' response. The operation field is set only when gSetOperationFieldToResult is on,
                ' whereas a build failure above always marks the row as Error.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, errormessage))
                glog.LogEntry(gError, "ItemSubtotal table. ListID: " & _tempItemSubtotal.ListID & ". Error . " & errormessage, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                End If
                NewError(TableNameQB, "AddRecords", errormessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemSubtotal table. ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sync DB to QB. Update record in QuickBooks with the database values
    Private Sub ModRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)
        ' Sends one database row to QuickBooks as a modify request, which must carry the record's
        ' current EditSequence. The flow mirrors AddRecords with one addition: a status 3200
        ' response triggers a rebuild and a resend using the EditSequence taken from that
        ' response.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim errormessage As String = ""
            ' An empty string means the row passes the modify checks and can be sent.
            errormessage = _tempItemSubtotal.CheckBeforeSend_ModRq
            If errormessage = "" Then
                'build table header
MISTAKE:        BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                'call function to create the xml file
                errormessage = _tempItemSubtotal.BuildXml_ModRq()
                If errormessage <> "" Then
                    ' BuildXml_ModRq has logged and recorded the error. The row is marked as a
                    ' failed modify.
                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, errormessage))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Return
                End If
                'build table footer
                BuildXmlTableFooterModRq(TableNameQB)

                'send request to QuickBooks
                gResponse = gXmlBuilder.NewSendRequest
                ' The 3200 test and the severity tests below read the status globals after this
                ' call, so it has to follow NewSendRequest.
                GetAttributesFromModRs(TableNameQB)
                'Checking to see if QuickBooks complained about the Edit Sequence
                'You can make this as a precaution in case the interface and quickbooks are out of sync
                'On update if the listid or edit sequence isn't OK then get a new edit sequence using the listid
                'Then submit update again. This only happens if you use another program or QuickBooks itself to modify through the gui
                If gStatusCode = "3200" Then
                    ' The Mod response is walked with _ModRs True, and its first ItemSubtotalRet's
                    ' EditSequence replaces the stale one. The GoTo then jumps back to the MISTAKE
                    ' label, which rebuilds the header, body and footer and sends again. If the
                    ' response holds no ItemSubtotalRet, First throws and the Catch ends the
                    ' attempt.
                    Dim tempItemSubtotalList2 As New List(Of ItemSubtotal)
                    WalkItemSubtotalQueryRs(tempItemSubtotalList2, gResponse, False, True)
                    _tempItemSubtotal.EditSequence = tempItemSubtotalList2.First.EditSequence
                    GoTo MISTAKE
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'add request and response for the database
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gResponse))
                'Check the status on the response. Specially look for a status Code other than 0
                ' The count grows only for modifies QuickBooks accepted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordUpdated = GlobalVariable.gRecordUpdated + 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)
                    ' Set before the branch. The refresh path uses this value for its
                    ' SetOperationFieldListID call, and the other path assigns it again before its
                    ' own call.
                    gOperationResult = "Updated"

                    ' Unlike AddRecords there is no delete first. The ListID does not change on
                    ' modify, so the record is written back under the same key.
                    If GlobalVariable.gRefreshDatabase = True Then
                        'Replace the record using the response received from QuickBooks at the moment of the Update
                        itemSubtotalList = New List(Of ItemSubtotal)
                        ' _ModRs True reads ItemSubtotalModRs, which holds the record as
                        ' QuickBooks now stores it, including its new EditSequence.
                        WalkItemSubtotalQueryRs(itemSubtotalList, gResponse, False, True)
                        'Send Response to Database
                        itemSubtotalList.First.UserData = gUserData
                        SendResponseToDatabase(itemSubtotalList)
                        SetOperationFieldListID(TableNameDB, itemSubtotalList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        'This should only happen if you are just updating to quickbooks and not refreshing using the database
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSubtotal. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Rows that fail the modify checks are logged with the validation message. The
                ' operation field is set only when gSetOperationFieldToResult is on.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSubtotal.ListID, errormessage))
                glog.LogEntry(gError, "ItemSubtotal table. ListID: " & _tempItemSubtotal.ListID & ". Error . " & errormessage, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                End If
                NewError(TableNameQB, "ModRecords", errormessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSubtotal table. ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Called as part of the populate function and refresh function. It checks the Database type and send the response to the appropiate database.
    'The response has already been parsed (the response string to the database)
    Private Sub SendResponseToDatabase(ByVal _itemSubtotalList As List(Of ItemSubtotal))
        'This function should call the correct database function depending on the DB type
        'The response to the database needs to be created on the particular task
        Try
            ' A DbType not listed writes nothing, and Azure goes through the SqlClient
            ' path. Errors are logged here and not rethrown, so callers go on as if the write
            ' succeeded.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_itemSubtotalList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_itemSubtotalList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_itemSubtotalList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_itemSubtotalList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_itemSubtotalList)
            End Select
        Catch ex As Exception
            ' The populate routines wrap each record in its own Try, so this Catch handles only
            ' failures outside those per-record blocks.
            glog.LogEntry(gError, "Error Sending ItemSubtotal Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    'Send the response to the Access database
    Private Sub AccessPopulate(_itemSubtotalList As List(Of ItemSubtotal))
        ' Writes each record to itemsubtotal through OleDb: it updates when a row with the same
        ' ListID exists and inserts otherwise. A second pass then replaces each record's row in
        ' the items table. Statements are built from only the fields that have values. Each record
        ' has its own Try, so one bad row does not stop the rest.
        Dim SQLQuery As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLInsertStringFields As String = ""
        Dim SQLInsertStringValues As String = ""
        ' Declared as Object so it can hold the ExecuteScalar result directly. The comparison with
        ' 0 below then converts it late-bound.
        Dim xcount As Object = 0
        For Each itemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Counted before the write, so a row that fails is still included in gRecordSent
                ' and in the progress event.
                gRecordSent += 1
                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence query runs when UserData is supported, when gAppendData is empty,
                ' or when the table already had rows. In any other case the query is skipped and
                ' xcount is not re-read for this record.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQLQuery = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(SQLQuery, oConnAccess)
                    ' If(ListID, "") substitutes an empty string when ListID is Nothing, so the
                    ' parameter value is never null.
                    commandAccess.Parameters.AddWithValue("@ListID", If(itemSubtotal.ListID, ""))
                    xcount = commandAccess.ExecuteScalar
                End If
                If xcount > 0 Then
                    'UPDATE existing record
                    SQLUpdateString = "UPDATE itemsubtotal Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only SET term without a leading comma, so it must
                        ' stay first; without it the leading comma is removed before the WHERE is
                        ' added. For example: "UPDATE itemsubtotal Set
                        ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,... WHERE
                        ' ListID=@ListID".
                        If itemSubtotal.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the string that DateTimeFromQBToDB
                            ' produced. A string it cannot parse throws, and the Catch skips the
                            ' record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLUpdateString = SQLUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLUpdateString = SQLUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLUpdateString = SQLUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLUpdateString = SQLUpdateString & ",Name=@Name"
                        End If
                        ' BarCodeValue, ItemDesc and SpecialItemType are always written, as DBNull
                        ' when empty, so a value cleared in QuickBooks is cleared here too. The
                        ' other columns keep their stored value when the new one is empty.
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",BarCodeValue=@BarCodeValue"
                        If itemSubtotal.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case,
                            ' which matches the boolean text in qbXML.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLUpdateString = SQLUpdateString & ",IsActive=@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",ItemDesc=@ItemDesc"
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                        Else
                            .Parameters.AddWithValue("@SpecialItemType", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",SpecialItemType=@SpecialItemType"
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLUpdateString = SQLUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLUpdateString = SQLUpdateString & ",UserData=@UserData"
                        End If
                        ' LSData comes from comparing the two timestamps. Equal times mean the
                        ' record is unchanged since creation (QBAdded), a creation time earlier
                        ' than the modified time means QBUpdated, and anything else writes no
                        ' LSData. Date.Parse throws on an empty time, which skips the record.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            ' OleDb binds parameters by position, not by name, so @ListID must be
                            ' added last to line up with the WHERE placeholder at the end of the
                            ' text.
                            SQLUpdateString = SQLUpdateString & " WHERE ListID=@ListID"
                        End If
                        'foreign keys
                        'primary key last
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Incremented only after ExecuteNonQuery returns, so statements that fail are
                    ' not counted.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'INSERT new record
                    SQLInsertStringFields = ""
                    SQLInsertStringValues = ""
                    ' Field names and placeholders are built in two parallel strings in the same
                    ' order, which OleDb's positional binding requires.
                    SQLUpdateString = "INSERT INTO itemsubtotal ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            SQLInsertStringFields = SQLInsertStringFields & "ListID"
                            SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                        End If
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeCreated"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeModified"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLInsertStringFields = SQLInsertStringFields & ",EditSequence"
                            SQLInsertStringValues = SQLInsertStringValues & ",@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLInsertStringFields = SQLInsertStringFields & ",Name"
                            SQLInsertStringValues = SQLInsertStringValues & ",@Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                            SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                            SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                        End If
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLInsertStringFields = SQLInsertStringFields & ",IsActive"
                            SQLInsertStringValues = SQLInsertStringValues & ",@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                            SQLInsertStringFields = SQLInsertStringFields & ",ItemDesc"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ItemDesc"
                        End If
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                            SQLInsertStringFields = SQLInsertStringFields & ",SpecialItemType"
                            SQLInsertStringValues = SQLInsertStringValues & ",@SpecialItemType"
                        End If
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLInsertStringFields = SQLInsertStringFields & ",UserData"
                            SQLInsertStringValues = SQLInsertStringValues & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            End If
                        End If
                        ' Example: with only ListID, Name and IsActive set, the text becomes
                        ' "INSERT INTO itemsubtotal ( ListID,Name,IsActive ) VALUES (
                        ' @ListID,@Name,@IsActive )".
                        SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & itemSubtotal.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
        ' Second pass over the same list. It runs after all the itemsubtotal writes, and a record
        ' whose first-pass write failed still gets its items row here.
        For Each i As ItemSubtotal In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Deleting by ListID first turns the insert that follows into a replacement, so
                ' repeated populates do not build up duplicate items rows.
                DeleteListRecordFromDB("items", i.ListID, False)
                SQLInsertStringFields = ""
                SQLInsertStringValues = ""
                SQLUpdateString = "INSERT INTO items ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If i.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", i.ListID)
                        SQLInsertStringFields = SQLInsertStringFields & "ListID"
                        SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                    End If
                    If i.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", i.Name)
                        SQLInsertStringFields = SQLInsertStringFields & ",FullName"
                        SQLInsertStringValues = SQLInsertStringValues & ",@FullName"
                    End If
                    ' TableName is always written as itemsubtotal, tagging which item table the
                    ' items row belongs to. The record's Name goes into FullName.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInsertStringFields = SQLInsertStringFields & ",TableName"
                    SQLInsertStringValues = SQLInsertStringValues & ",@TableName"
                    If i.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", i.BarCodeValue)
                        SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                        SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                    End If
                    If i.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", i.ExternalGUID)
                        SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                        SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                    End If
                    SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & i.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''Send the response to the Sql server or SQL Server CE 
    Private Sub SQLServerPopulate(ByVal _itemSubtotalList As List(Of ItemSubtotal))
        ' The same upsert-then-items sequence as the Access version, over oConnSQL, used for both
        ' SQL Server and Azure. SqlClient binds @ parameters by name, so the order they are added
        ' in does not affect binding here.
        Dim SQLQuery As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLInsertStringFields As String = ""
        Dim SQLInsertStringValues As String = ""
        Dim xcount As Object = 0
        For Each itemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQLQuery = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(SQLQuery, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(itemSubtotal.ListID, ""))
                    ' ExecuteScalar returns the COUNT(*) value, and a result above 0 selects the
                    ' UPDATE branch.
                    xcount = commandSQL.ExecuteScalar
                End If
                If xcount > 0 Then
                    'UPDATE existing record
                    SQLUpdateString = "UPDATE itemsubtotal Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TimeCreated leads the SET list for the same reason as in the Access
                        ' version, because it is the one term written without a leading comma.
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLUpdateString = SQLUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLUpdateString = SQLUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLUpdateString = SQLUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLUpdateString = SQLUpdateString & ",Name=@Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",BarCodeValue=@BarCodeValue"
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLUpdateString = SQLUpdateString & ",IsActive=@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",ItemDesc=@ItemDesc"
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                        Else
                            .Parameters.AddWithValue("@SpecialItemType", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",SpecialItemType=@SpecialItemType"
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLUpdateString = SQLUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLUpdateString = SQLUpdateString & ",UserData=@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            SQLUpdateString = SQLUpdateString & " WHERE ListID=@ListID"
                        End If
                        'foreign keys
                        'primary key last
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'INSERT new record
                    SQLInsertStringFields = ""
                    SQLInsertStringValues = ""
                    SQLUpdateString = "INSERT INTO itemsubtotal ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            SQLInsertStringFields = SQLInsertStringFields & "ListID"
                            SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                        End If
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeCreated"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeModified"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLInsertStringFields = SQLInsertStringFields & ",EditSequence"
                            SQLInsertStringValues = SQLInsertStringValues & ",@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLInsertStringFields = SQLInsertStringFields & ",Name"
                            SQLInsertStringValues = SQLInsertStringValues & ",@Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                            SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                            SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                        End If
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLInsertStringFields = SQLInsertStringFields & ",IsActive"
                            SQLInsertStringValues = SQLInsertStringValues & ",@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                            SQLInsertStringFields = SQLInsertStringFields & ",ItemDesc"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ItemDesc"
                        End If
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                            SQLInsertStringFields = SQLInsertStringFields & ",SpecialItemType"
                            SQLInsertStringValues = SQLInsertStringValues & ",@SpecialItemType"
                        End If
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLInsertStringFields = SQLInsertStringFields & ",UserData"
                            SQLInsertStringValues = SQLInsertStringValues & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            End If
                        End If
                        ' Only non-empty fields appear in the statement, so elements missing from
                        ' the QuickBooks response are left to the table's defaults in a new row.
                        SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & itemSubtotal.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
        ' Uses the same SQL connection for the items rows, so each record costs one delete and one
        ' insert here.
        For Each i As ItemSubtotal In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                DeleteListRecordFromDB("items", i.ListID, False)
                SQLInsertStringFields = ""
                SQLInsertStringValues = ""
                SQLUpdateString = "INSERT INTO items ( "
                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()
                    If i.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", i.ListID)
                        SQLInsertStringFields = SQLInsertStringFields & "ListID"
                        SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                    End If
                    If i.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", i.Name)
                        SQLInsertStringFields = SQLInsertStringFields & ",FullName"
                        SQLInsertStringValues = SQLInsertStringValues & ",@FullName"
                    End If
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInsertStringFields = SQLInsertStringFields & ",TableName"
                    SQLInsertStringValues = SQLInsertStringValues & ",@TableName"
                    If i.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", i.BarCodeValue)
                        SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                        SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                    End If
                    If i.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", i.ExternalGUID)
                        SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                        SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                    End If
                    SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & i.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''Send the response to the MySqlFunction server
    Private Sub MySQLServerPopulate(_itemSubtotalList As List(Of ItemSubtotal))
        ' The same upsert-then-items sequence over oConnMySQL with MySqlCommand, using named @
        ' parameters exactly as the SQL Server version does.
        Dim SQLQuery As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLInsertStringFields As String = ""
        Dim SQLInsertStringValues As String = ""
        Dim xcount As Object = 0
        For Each itemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQLQuery = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    ' The count query binds @ListID by name, with an empty string standing in for
                    ' a missing ListID.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SQLQuery, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(itemSubtotal.ListID, ""))
                    xcount = commandMySQL.ExecuteScalar
                End If
                If xcount > 0 Then
                    'UPDATE existing record
                    SQLUpdateString = "UPDATE itemsubtotal Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLUpdateString = SQLUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLUpdateString = SQLUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLUpdateString = SQLUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLUpdateString = SQLUpdateString & ",Name=@Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",BarCodeValue=@BarCodeValue"
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLUpdateString = SQLUpdateString & ",IsActive=@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",ItemDesc=@ItemDesc"
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                        Else
                            .Parameters.AddWithValue("@SpecialItemType", Convert.DBNull)
                        End If
                        SQLUpdateString = SQLUpdateString & ",SpecialItemType=@SpecialItemType"
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLUpdateString = SQLUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLUpdateString = SQLUpdateString & ",UserData=@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLUpdateString = SQLUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            SQLUpdateString = SQLUpdateString & " WHERE ListID=@ListID"
                        End If
                        'foreign keys
                        'primary key last
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'INSERT new record
                    SQLInsertStringFields = ""
                    SQLInsertStringValues = ""
                    SQLUpdateString = "INSERT INTO itemsubtotal ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSubtotal.ListID)
                            SQLInsertStringFields = SQLInsertStringFields & "ListID"
                            SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                        End If
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeCreated"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeModified"
                            SQLInsertStringValues = SQLInsertStringValues & ",@TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSubtotal.EditSequence)
                            SQLInsertStringFields = SQLInsertStringFields & ",EditSequence"
                            SQLInsertStringValues = SQLInsertStringValues & ",@EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSubtotal.Name)
                            SQLInsertStringFields = SQLInsertStringFields & ",Name"
                            SQLInsertStringValues = SQLInsertStringValues & ",@Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSubtotal.BarCodeValue)
                            SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                            SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                        End If
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSubtotal.IsActive))
                            SQLInsertStringFields = SQLInsertStringFields & ",IsActive"
                            SQLInsertStringValues = SQLInsertStringValues & ",@IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSubtotal.ItemDesc)
                            SQLInsertStringFields = SQLInsertStringFields & ",ItemDesc"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ItemDesc"
                        End If
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.AddWithValue("@SpecialItemType", itemSubtotal.SpecialItemType)
                            SQLInsertStringFields = SQLInsertStringFields & ",SpecialItemType"
                            SQLInsertStringValues = SQLInsertStringValues & ",@SpecialItemType"
                        End If
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSubtotal.ExternalGUID)
                            SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                            SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSubtotal.UserData)
                            SQLInsertStringFields = SQLInsertStringFields & ",UserData"
                            SQLInsertStringValues = SQLInsertStringValues & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",@LSData"
                            End If
                        End If

                        ' LSData appears in the field list only when one of the two timestamp
                        ' comparisons matched.
                        SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSubtotal.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
        ' Items rows for MySQL. FullName takes the record's Name, and BarCodeValue and
        ' ExternalGUID are included only when set.
        For Each i As ItemSubtotal In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                DeleteListRecordFromDB("items", i.ListID, False)
                SQLInsertStringFields = ""
                SQLInsertStringValues = ""
                SQLUpdateString = "INSERT INTO items ( "
                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If i.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", i.ListID)
                        SQLInsertStringFields = SQLInsertStringFields & "ListID"
                        SQLInsertStringValues = SQLInsertStringValues & "@ListID"
                    End If
                    If i.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", i.Name)
                        SQLInsertStringFields = SQLInsertStringFields & ",FullName"
                        SQLInsertStringValues = SQLInsertStringValues & ",@FullName"
                    End If
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInsertStringFields = SQLInsertStringFields & ",TableName"
                    SQLInsertStringValues = SQLInsertStringValues & ",@TableName"
                    If i.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", i.BarCodeValue)
                        SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                        SQLInsertStringValues = SQLInsertStringValues & ",@BarCodeValue"
                    End If
                    If i.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", i.ExternalGUID)
                        SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                        SQLInsertStringValues = SQLInsertStringValues & ",@ExternalGUID"
                    End If
                    SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & i.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''Send the response to the Oracle server
    Private Sub OraclePopulate(_itemSubtotalList As List(Of ItemSubtotal))
        ' The Oracle variant. Placeholders use the :name form and parameters are OracleParameter
        ' objects. Unlike the other three routines, its UPDATE sets BarCodeValue, ItemDesc and
        ' SpecialItemType only when they have values, and IsActive is passed as text rather than
        ' converted to Boolean.
        Dim SQLQuery As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLInsertStringFields As String = ""
        Dim SQLInsertStringValues As String = ""
        Dim xcount As Object = 0
        For Each itemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQLQuery = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(SQLQuery, oConnOracle)
                    ' ODP.NET binds parameters by position unless BindByName is set, so every
                    ' Oracle statement here adds its parameters in the order their placeholders
                    ' appear.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(itemSubtotal.ListID, "")))
                    xcount = commandOracle.ExecuteScalar
                End If
                If xcount > 0 Then
                    'UPDATE existing record
                    SQLUpdateString = "UPDATE itemsubtotal Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle
                        .Parameters.Clear()
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated)))
                            SQLUpdateString = SQLUpdateString & "TimeCreated=:TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified)))
                            SQLUpdateString = SQLUpdateString & ",TimeModified=:TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", itemSubtotal.EditSequence))
                            SQLUpdateString = SQLUpdateString & ",EditSequence=:EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", itemSubtotal.Name))
                            SQLUpdateString = SQLUpdateString & ",Name=:Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", itemSubtotal.BarCodeValue))
                            SQLUpdateString = SQLUpdateString & ",BarCodeValue=:BarCodeValue"
                        End If
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", itemSubtotal.IsActive))
                            SQLUpdateString = SQLUpdateString & ",IsActive=:IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", itemSubtotal.ItemDesc))
                            SQLUpdateString = SQLUpdateString & ",ItemDesc=:ItemDesc"
                        End If
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialItemType", itemSubtotal.SpecialItemType))
                            SQLUpdateString = SQLUpdateString & ",SpecialItemType=:SpecialItemType"
                        End If
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", itemSubtotal.ExternalGUID))
                            SQLUpdateString = SQLUpdateString & ",ExternalGUID=:ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", itemSubtotal.UserData))
                            SQLUpdateString = SQLUpdateString & ",UserData=:UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBAdded"))
                                SQLUpdateString = SQLUpdateString & ",LSData=:LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBUpdated"))
                                SQLUpdateString = SQLUpdateString & ",LSData=:LSData"
                            End If
                        End If
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If itemSubtotal.ListID <> "" Then
                            ' ListID is added last to match the WHERE placeholder at the end of
                            ' the text, as positional binding requires.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", itemSubtotal.ListID))
                            SQLUpdateString = SQLUpdateString & " WHERE ListID=:ListID"
                        End If
                        'foreign keys
                        'primary key last
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'INSERT new record
                    SQLInsertStringFields = ""
                    SQLInsertStringValues = ""
                    SQLUpdateString = "INSERT INTO itemsubtotal ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If itemSubtotal.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", itemSubtotal.ListID))
                            SQLInsertStringFields = SQLInsertStringFields & "ListID"
                            SQLInsertStringValues = SQLInsertStringValues & ":ListID"
                        End If
                        If itemSubtotal.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(itemSubtotal.TimeCreated)))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeCreated"
                            SQLInsertStringValues = SQLInsertStringValues & ",:TimeCreated"
                        End If
                        If itemSubtotal.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(itemSubtotal.TimeModified)))
                            SQLInsertStringFields = SQLInsertStringFields & ",TimeModified"
                            SQLInsertStringValues = SQLInsertStringValues & ",:TimeModified"
                        End If
                        If itemSubtotal.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", itemSubtotal.EditSequence))
                            SQLInsertStringFields = SQLInsertStringFields & ",EditSequence"
                            SQLInsertStringValues = SQLInsertStringValues & ",:EditSequence"
                        End If
                        If itemSubtotal.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", itemSubtotal.Name))
                            SQLInsertStringFields = SQLInsertStringFields & ",Name"
                            SQLInsertStringValues = SQLInsertStringValues & ",:Name"
                        End If
                        If itemSubtotal.BarCodeValue <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", itemSubtotal.BarCodeValue))
                            SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                            SQLInsertStringValues = SQLInsertStringValues & ",:BarCodeValue"
                        End If
                        If itemSubtotal.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", itemSubtotal.IsActive))
                            SQLInsertStringFields = SQLInsertStringFields & ",IsActive"
                            SQLInsertStringValues = SQLInsertStringValues & ",:IsActive"
                        End If
                        If itemSubtotal.ItemDesc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", itemSubtotal.ItemDesc))
                            SQLInsertStringFields = SQLInsertStringFields & ",ItemDesc"
                            SQLInsertStringValues = SQLInsertStringValues & ",:ItemDesc"
                        End If
                        If itemSubtotal.SpecialItemType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialItemType", itemSubtotal.SpecialItemType))
                            SQLInsertStringFields = SQLInsertStringFields & ",SpecialItemType"
                            SQLInsertStringValues = SQLInsertStringValues & ",:SpecialItemType"
                        End If
                        If itemSubtotal.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", itemSubtotal.ExternalGUID))
                            SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                            SQLInsertStringValues = SQLInsertStringValues & ",:ExternalGUID"
                        End If
                        If itemSubtotal.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", itemSubtotal.UserData))
                            SQLInsertStringFields = SQLInsertStringFields & ",UserData"
                            SQLInsertStringValues = SQLInsertStringValues & ",:UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) = 0) Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBAdded"))
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",:LSData"
                            ElseIf (Date.Parse(itemSubtotal.TimeCreated).CompareTo(Date.Parse(itemSubtotal.TimeModified)) < 0) Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "QBUpdated"))
                                SQLInsertStringFields = SQLInsertStringFields & ",LSData"
                                SQLInsertStringValues = SQLInsertStringValues & ",:LSData"
                            End If
                        End If
                        ' Example: with only ListID and Name set, the text becomes "INSERT INTO
                        ' itemsubtotal ( ListID,Name ) VALUES ( :ListID,:Name )".
                        SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & itemSubtotal.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
        ' Oracle items rows use the same :name placeholders, with parameters added in statement
        ' order.
        For Each i As ItemSubtotal In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Removes the old items row for this ListID before inserting the new one.
                DeleteListRecordFromDB("items", i.ListID, False)
                SQLInsertStringFields = ""
                SQLInsertStringValues = ""
                SQLUpdateString = "INSERT INTO items ( "
                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If i.ListID <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", i.ListID))
                        SQLInsertStringFields = SQLInsertStringFields & "ListID"
                        SQLInsertStringValues = SQLInsertStringValues & ":ListID"
                    End If
                    If i.Name <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", i.Name))
                        SQLInsertStringFields = SQLInsertStringFields & ",FullName"
                        SQLInsertStringValues = SQLInsertStringValues & ",:FullName"
                    End If
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", TableNameDB))
                    SQLInsertStringFields = SQLInsertStringFields & ",TableName"
                    SQLInsertStringValues = SQLInsertStringValues & ",:TableName"
                    If i.BarCodeValue <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", i.BarCodeValue))
                        SQLInsertStringFields = SQLInsertStringFields & ",BarCodeValue"
                        SQLInsertStringValues = SQLInsertStringValues & ",:BarCodeValue"
                    End If
                    If i.ExternalGUID <> "" Then
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", i.ExternalGUID))
                        SQLInsertStringFields = SQLInsertStringFields & ",ExternalGUID"
                        SQLInsertStringValues = SQLInsertStringValues & ",:ExternalGUID"
                    End If
                    SQLUpdateString = SQLUpdateString & SQLInsertStringFields & " ) VALUES ( " & SQLInsertStringValues & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & i.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    'Walk out the response from QuickBooks based on the table walkout
    Private Sub WalkItemSubtotalQueryRs(ByVal _itemSubtotalList As List(Of ItemSubtotal), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Parses a qbXML response into ItemSubtotal objects and appends them to the given list.
        ' The XML comes from _Response when it is non-empty, and from gResponse otherwise. _AddRs
        ' or _ModRs select the Add or Mod response element instead of the Query one. Errors,
        ' including malformed XML, are logged and leave the list holding whatever was added before
        ' the failure.
        Try
            If gCancel = True Then
                Return
            End If
            Dim xmlDoc As New XmlDocument
            Dim xmlList As XmlNodeList
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            If _AddRs = True Then
                xmlList = xmlDoc.GetElementsByTagName("ItemSubtotalAddRs")
            ElseIf _ModRs = True Then
                xmlList = xmlDoc.GetElementsByTagName("ItemSubtotalModRs")
            Else
                xmlList = xmlDoc.GetElementsByTagName("ItemSubtotalQueryRs")
            End If
            ' If no matching Rs element exists, nothing is added. Otherwise the first one found
            ' becomes gResponseNode.
            If xmlList.Count > 0 Then
                gResponseNode = xmlList.Item(0)

                ' gStatusCode must hold an integer string, and only non-negative codes are walked.
                ' Example: "0" or "3200" proceed, "-1" adds nothing, and a non-numeric value
                ' throws into the Catch.
                Select Case Convert.ToInt32(gStatusCode)
                    Case Is >= 0   'OK. got something
                        ' An XPath that starts with // searches the whole document, not only below
                        ' gResponseNode, so every ItemSubtotalRet in the response is collected.
                        Dim nodeList2 As XmlNodeList = gResponseNode.SelectNodes("//" & TableNameQB & "Ret")
                        Dim count2 As Integer
                        For count2 = 0 To nodeList2.Count - 1
                            If gCancel = True Then
                                Return
                            End If
                            Dim childNode As XmlNode = nodeList2.Item(count2)
                            ' WalkItemSubtotalRet appends one object per Ret node. Cancellation
                            ' between nodes stops with the records found so far.
                            WalkItemSubtotalRet(childNode, _itemSubtotalList)
                        Next
                End Select
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemSubtotal Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSubtotalQueryRs", ex.Message, "")
        End Try
    End Sub

    'Walk out the record from the response
    Private Sub WalkItemSubtotalRet(ByVal ItemSubtotalRet As XmlNode, ByVal _itemSubtotalList As List(Of ItemSubtotal))
        ' Builds one ItemSubtotal from an ItemSubtotalRet node. Each child element's text is
        ' copied only when that element exists, so missing elements leave the property as a new
        ' ItemSubtotal has it. UserData and Operation are not read from the response; callers that
        ' need UserData set it afterwards.
        Try
            If gCancel = True Then
                Return
            End If
            If ItemSubtotalRet Is Nothing Then
                Return

            End If

            Dim itemSubtotal As New ItemSubtotal
            With itemSubtotal
                If ItemSubtotalRet.SelectSingleNode("./" & "ListID") Is Nothing = False Then .ListID = ItemSubtotalRet.SelectSingleNode("./" & "ListID").InnerText
                ' Times pass through DateTimeFromQBToDB before they are stored. The populate
                ' routines later parse that result with Convert.ToDateTime and Date.Parse, so the
                ' two formats must stay compatible.
                If ItemSubtotalRet.SelectSingleNode("./" & "TimeCreated") Is Nothing = False Then .TimeCreated = Module_SDKCore.DateTimeFromQBToDB(ItemSubtotalRet.SelectSingleNode("./" & "TimeCreated").InnerText)
                If ItemSubtotalRet.SelectSingleNode("./" & "TimeModified") Is Nothing = False Then .TimeModified = Module_SDKCore.DateTimeFromQBToDB(ItemSubtotalRet.SelectSingleNode("./" & "TimeModified").InnerText)
                If ItemSubtotalRet.SelectSingleNode("./" & "EditSequence") Is Nothing = False Then .EditSequence = ItemSubtotalRet.SelectSingleNode("./" & "EditSequence").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "Name") Is Nothing = False Then .Name = ItemSubtotalRet.SelectSingleNode("./" & "Name").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "BarCodeValue") Is Nothing = False Then .BarCodeValue = ItemSubtotalRet.SelectSingleNode("./" & "BarCodeValue").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "IsActive") Is Nothing = False Then .IsActive = ItemSubtotalRet.SelectSingleNode("./" & "IsActive").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "ItemDesc") Is Nothing = False Then .ItemDesc = ItemSubtotalRet.SelectSingleNode("./" & "ItemDesc").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "SpecialItemType") Is Nothing = False Then .SpecialItemType = ItemSubtotalRet.SelectSingleNode("./" & "SpecialItemType").InnerText
                If ItemSubtotalRet.SelectSingleNode("./" & "ExternalGUID") Is Nothing = False Then .ExternalGUID = ItemSubtotalRet.SelectSingleNode("./" & "ExternalGUID").InnerText

            End With
            ' Reached only if every field copied without error. An exception drops this record,
            ' but the caller's loop continues with the next node.
            _itemSubtotalList.Add(itemSubtotal)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSubtotalRet", ex.Message, "")
        End Try
    End Sub

End Class
