Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Keeps the itemdiscount table
''' in step with QuickBooks ItemDiscount records.
''' Each item is also mirrored into the shared items table.
''' Requests, responses and counters travel through the module's globals (gResponse, gStatusCode,
''' gRetCount ...), so only one operation of this class runs at a time.
''' </summary>
Public Class ItemDiscounts
    'list of ItemDiscount records parsed from QuickBooks
    Public itemDiscountList As New List(Of ItemDiscount)
    'list of ItemDiscount records read from the database to send to QuickBooks
    Public itemDiscountListToUpd As New List(Of ItemDiscount)

    ''' <summary>
    ''' TableNameQB and EnumTableName go to every QuickBooks request helper, trace and NewError
    ''' call, while TableNameDB names the table that WriteRow, DeleteListRecordFromDB and
    ''' SetOperationFieldListID work on. The shared items table is addressed by the literal "items"
    ''' instead.
    ''' </summary>
    Public Const TableNameQB As String = "ItemDiscount"
    Public Const TableNameDB As String = "itemdiscount"
    Public Const EnumTableName As qbTableName = qbTableName.ItemDiscount
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    'Counts the records received from QuickBooks during a block populate
    Private mRecordCount As Integer = 0

    ' Events to communicate with the application front-end
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised with a running count and a total: gRecordSent against gtotalRecord while writing to
    ''' the database, and gRecordDeleted, gRecordAdded or gRecordUpdated against the matching count
    ''' read in UpdateQB while sending to QuickBooks.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time gCancel is seen set, and also when a populate path cannot open the database
    ''' connection, so the front end gets the same signal for both kinds of stop.
    ''' </summary>
    Public Event CancelEvent()

    'Raw responses and parsed blocks passed from the retrieval thread to the writing thread
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Enqueue and Dequeue on this queue always run inside SyncLock on the queue itself; the
    ''' writing loop reads Count outside the lock only to decide whether to sleep. mResponseQueue
    ''' above is filled and drained by GetRecordsFromQb alone.
    ''' </summary>
    Private mItemDiscountParsedQueue As New Queue(Of List(Of ItemDiscount))

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Populate
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Full load of the table. Date chunks are used when NumberOfDayInChunk is above 0 (transactions
        ' only), blocks when the count exceeds AmountRecordsPerQuery, otherwise one request. An empty or
        ' unsupported table counts as success.
        Try
            glog.LogEntry(gInfo, "Populating ItemDiscount Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemDiscount Table.")
            ' gRecordSent is the progress counter that SendResponseToDatabase raises with
            ' RecordEvent; it starts over at zero on each populate.
            gRecordSent = 0
            itemDiscountList = New List(Of ItemDiscount)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the count as a string in gRetCount; a "0" skips every request
            ' and goes straight to the status message checks at the end of the method.
            GetRecordCount(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                ' With AmountRecordsPerQuery 500, a count of 1200 hands the whole load to a block
                ' method and its result is returned as is; a count of 300, or a string TryParse
                ' cannot read, falls through to the single request below.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between fetching and writing at the same
                        ' time on two threads and strictly alternating fetch and write on this
                        ' one.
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
                ' One request for the whole table; the answer lands in gResponse, and an empty
                ' gResponse means the request itself failed, with the reason left in
                ' gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemDiscount: " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes reads the status of gResponse into gStatusCode and gStatusMessage.
                ' "-1" is a hard failure, "0" means records came back, and any other code skips to
                ' the message checks at the end, which return True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemDiscount: " & gStatusMessage, gMyName)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' With no response string given, the parser reads gResponse, the reply just
                    ' received.
                    WalkItemDiscountQueryRs(itemDiscountList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'create the table only when populate is called and there are records to send back
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' In "del" mode on a table with no records the old contents are cleared
                        ' before writing, either by recreating the table or by deleting its rows;
                        ' in any other mode the existing rows stay in place.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' The connection is opened only after the records are parsed and the table is
                    ' prepared, and SendResponseToDatabase depends on it being open.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemDiscount Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is reset to what was actually parsed, so progress runs from 1/300
                    ' up to 300/300 for 300 parsed records whatever the earlier count said.
                    gtotalRecord = itemDiscountList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemDiscountList)
                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was neither "0" nor "-1". These
            ' two QuickBooks messages are logged as information, anything else as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemDiscount is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
            Else
                glog.LogEntry(gWarning, "Could not populate ItemDiscount Table. " & gStatusMessage, gMyName)
            End If
            ' Exceptions and cancels return False; every path that reaches this point returns
            ' True, even after the warning above.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemDiscount Table. " & ex.Message, gMyName)
            ' NewError records the failure against the table name, alongside the log entry.
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlockMultiThreat    Retrieves blocks on a second thread while this one writes them
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlockMultiThreat() As Boolean
        ' The countdown moves by AmountRecordsPerQuery per block written, from the count that
        ' Populate read, so the loop ends after the last block.
        Dim remainingRecords As Integer = gtotalRecord
        Try
            ' New queues, counters and list on each call, so nothing left from an earlier,
            ' cancelled run is written into this one.
            mResponseQueue = New Queue(Of String)
            mItemDiscountParsedQueue = New Queue(Of List(Of ItemDiscount))
            mRecordCount = 0
            itemDiscountList = New List(Of ItemDiscount)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Table preparation finishes before the retrieval thread starts, so the first block is
            ' never written ahead of it.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' GetRecordsFromQb runs on its own thread and writes the shared globals (gResponse,
            ' gRetCount, gtotalRecord, gIteratorID) while this thread writes blocks; its first
            ' request to QuickBooks overlaps with opening the connection below.
            Dim QbRecordRetrieval As New Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemDiscount Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Writing loop: it sleeps 10 ms whenever no parsed block is waiting, and leaves once
            ' the retrieval thread has ended with the queue empty, or after a write when the
            ' countdown has also reached zero under those same two conditions.
            While True
                If gCancel Then
                    ' Abort ends the retrieval thread wherever it is; the handler in
                    ' GetRecordsFromQb returns quietly for that exception.
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If mItemDiscountParsedQueue.Count = 0 Then
                    ' The retrieval thread has ended and nothing is left to write.
                    If QbRecordRetrieval.IsAlive = False And mItemDiscountParsedQueue.Count = 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' Example with gtotalRecord 1200 and AmountRecordsPerQuery 500: the countdown goes
                ' 700, 200, -300, so the third block written can end the loop.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                ' Only the Dequeue is locked; the database write runs outside the lock, so the
                ' retrieval thread can queue the next block meanwhile.
                SyncLock mItemDiscountParsedQueue
                    itemDiscountList = mItemDiscountParsedQueue.Dequeue
                End SyncLock
                ' Each write adds to gRecordSent; the total shown beside it is whatever
                ' gtotalRecord holds now, which the retrieval thread resets from its first reply.
                SendResponseToDatabase(itemDiscountList)
                itemDiscountList = New List(Of ItemDiscount)
                ' A countdown at or below zero is not enough alone: while the retrieval thread is
                ' alive or a block is queued the loop goes on, writing queued blocks and then
                ' leaving through the empty-queue test above.
                If remainingRecords <= 0 AndAlso Not QbRecordRetrieval.IsAlive AndAlso mItemDiscountParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemDiscount Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            ' Besides the log entry and NewError, TraceErrorSave keeps a trace of the failure,
            ' here with an empty second argument.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    'Retrieval thread of PopulateBlockMultiThreat: queries QuickBooks with an iterator and queues each parsed block.
    Private Sub GetRecordsFromQb()
        ' A local list per block, so this thread never touches the list the writing thread uses.
        Dim _blockList As New List(Of ItemDiscount)
        Try
            ' True starts a new iterator with no iterator ID; the reply leaves gResponse, the
            ' block size in gRetCount and what is left in gIteratorRemainingCount, and later calls
            ' pass gIteratorID to continue the same iterator.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            mResponseQueue.Enqueue(gResponse)
            ' Expected total = first block plus what the iterator reports left: 500 received and
            ' 700 remaining give 1200. This overwrites the count Populate read, so progress totals
            ' follow the iterator from now on.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            ' Peek then Dequeue hands the same response first to the trace and then to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemDiscountQueryRs(_blockList, mResponseQueue.Dequeue)
            SyncLock mItemDiscountParsedQueue
                mItemDiscountParsedQueue.Enqueue(_blockList)
            End SyncLock
            ' Events raised here run their handlers on this retrieval thread, not on the thread
            ' that called Populate.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            ' Runs until the records received reach the expected total; a cancel ends the thread
            ' quietly, and the writing loop raises CancelEvent itself.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Holds back the next request while more than 10 raw responses are waiting.
                While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' False continues the iterator named by gIteratorID instead of starting a new one.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' A new list for each block, so a block already queued for the writing thread is
                ' never added to.
                _blockList = New List(Of ItemDiscount)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemDiscountQueryRs(_blockList, mResponseQueue.Dequeue)
                SyncLock mItemDiscountParsedQueue
                    mItemDiscountParsedQueue.Enqueue(_blockList)
                End SyncLock
                ' Received count example: 500, 1000, 1200 reaches a total of 1200 and the loop
                ' ends; a block of 0 ends it at once, even below the total, so an iterator that
                ' runs dry does not keep the thread requesting.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            ' Abort and cancel end the thread through here on purpose and are not reported.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemDiscount Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'PopulateBlock    Gets the records in blocks of AmountRecordsPerQuery and writes each block before asking for the next
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function PopulateBlock() As Boolean
        Try
            ' Counters restart: gRecordSent for progress, mRecordCount for the records received so
            ' far.
            gRecordSent = 0
            mRecordCount = 0
            itemDiscountList = New List(Of ItemDiscount)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block starts the iterator; the whole method is sequential, each block
            ' being parsed and written before the next is requested.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first reply is parsed before the table is prepared and the connection opened, so
            ' those happen once, between the first fetch and the first write.
            WalkItemDiscountQueryRs(itemDiscountList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB)
            End If
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemDiscount Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written against the total Populate read; only after that is
            ' gtotalRecord replaced by the iterator's figure below.
            SendResponseToDatabase(itemDiscountList)

            'the total is what the first block returned plus what the iterator says remains
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace gets the running count of received records, after the first block and
            ' again after each later one.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                itemDiscountList = New List(Of ItemDiscount)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count grows before the zero test: with blocks of 500, 500 and 200 it reads
                ' 500, 1000, 1200 and the loop stops at the total of 1200; a block of 0 exits
                ' without parsing or writing anything.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                ' Parses gResponse from the iterator call above into the fresh list.
                WalkItemDiscountQueryRs(itemDiscountList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemDiscountList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemDiscount Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'RefreshFromQB    Brings the records changed in QuickBooks since the last run into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function RefreshFromQB() As Boolean
        ' Deletions are applied first, then one refresh request fetches the changed records. Returns
        ' False when nothing changed as well as on errors.
        Try
            glog.LogEntry(gInfo, "Refreshing ItemDiscount Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemDiscount Table.")
            gRecordSent = 0
            itemDiscountList = New List(Of ItemDiscount)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are handled first; that method catches its own errors, so a failure there
            ' does not stop the refresh request below.
            HandlesDeletedListFromQB()
            ' One request for the records changed since the last run; the reply lands in gResponse
            ' and goes through the same empty and status checks as in Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemDiscount: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemDiscount: " & gStatusMessage, gMyName)
                Return False
            End If
            ' Only status "0" writes anything; the table is never cleared or recreated during a
            ' refresh, and each parsed record simply goes to WriteRow.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemDiscountQueryRs(itemDiscountList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The progress total is the number of changed records parsed.
                gtotalRecord = itemDiscountList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemDiscountList)
                Return True
            End If

            ' The first two messages mean nothing changed; the table-prefixed form is logged as it
            ' stands; any other message is an error. All three end in False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemDiscount table records haven't changed since the last populate or refresh ran to the database.", gMyName)
            ElseIf gStatusMessage = "ItemDiscount table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemDiscount table. " & gStatusMessage, gMyName)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemDiscount table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'Sync QB to DB. Applies the list records deleted in QuickBooks to the database.
    Private Sub HandlesDeletedListFromQB()
        Try
            ' Asks QuickBooks for deleted list records of this type; GetAttributesListDeleted
            ' reads the reply's status into gStatusCode.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Parses the reply into gListDeletedRetList, which both loops below go through.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim recordDeleted As Boolean = True
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        ' For each deleted ListID the items row goes first, then the itemdiscount
                        ' row; the log entry is written when recordDeleted is True after that
                        ' second call.
                        DeleteListRecordFromDB("items", ld.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, recordDeleted)
                        If recordDeleted Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted")
                        End If
                    Next
                End If
                ' Independent of the flag above: the deleted records can be removed from the
                ' database, stored to it, both, or neither.
                If gSendDeletedRecordsToDatabase Then
                    For Each ld As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemDiscount table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'UpdateQB    Sends the rows marked for refresh, update, add or delete to QuickBooks
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Rows are read in the order refresh, update, add, delete.
        ' A failure on one row is logged and the next row is tried; only a cancel or an error outside
        ' the loop returns False.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemDiscount table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemDiscount table.")
            gRecordSent = 0
            ' Request IDs follow list position because the ID goes up after every record, failed
            ' or not: the third record sent gets ID 3.
            Dim _requestID As Integer = 1
            ' Request and response XML are collected per ListID for this run only, so both lists
            ' and the records to send start empty.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            itemDiscountListToUpd = New List(Of ItemDiscount)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ReadRecordsToUpdate(GetRecordToRefreshByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToUpdateByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToAddByTableName(TableNameDB))
            ReadRecordsToUpdate(GetDataRecordsToDeleteByTableName(TableNameDB))
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("Database queried")

            ' The totals reported with RecordEvent come from the table list entry for
            ' gCurrentTableNameDB, not from the rows just read.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _record As ItemDiscount In itemDiscountListToUpd
                Try
                    ' Both globals are set before dispatch: RefreshRecords queries by
                    ' gIDKEYUpdating, and the add, update and refresh paths copy gUserData onto
                    ' the row they write back.
                    gIDKEYUpdating = _record.ListID
                    gUserData = _record.UserData
                    ' Operation must be exactly one of these four lowercase words.
                    If _record.Operation = "delete" Then
                        DeleteRecords(_record)
                    End If
                    If _record.Operation = "add" Then
                        AddRecords(_record, _requestID)
                    End If
                    If _record.Operation = "update" Then
                        ModRecords(_record, _requestID)
                    End If
                    If _record.Operation = "refresh" Then
                        RefreshRecords(_record)
                    End If
                    ' A record whose Operation matches none of the four words is skipped but still
                    ' uses up a request ID.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemDiscount table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' A record that threw goes on through Continue For without reaching this cancel
                ' check.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' One trace for the whole run, written after all records.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemDiscount table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    'Adds the rows of one reader to the list of records to send, and closes the reader. A Nothing reader adds nothing.
    Private Sub ReadRecordsToUpdate(_reader As Object)
        ' The reader is kept in dataReaderObject while SetDataFromDB builds one record from each
        ' row.
        dataReaderObject = _reader
        If dataReaderObject IsNot Nothing Then
            While dataReaderObject.Read()
                Dim _record As New ItemDiscount
                _record.SetDataFromDB(dataReaderObject)
                itemDiscountListToUpd.Add(_record)
            End While
            ' Closed once read out, so each of the four readers in UpdateQB is used and closed in
            ' turn.
            dataReaderObject.Close()
        End If
    End Sub

    'Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites the database copy, keeping its UserData.
    Private Sub RefreshRecords(_tempItemDiscount As ItemDiscount)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The request uses gIDKEYUpdating, which UpdateQB set to this record's ListID;
            ' GetAttributes then reads the reply's status.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                itemDiscountList = New List(Of ItemDiscount)
                WalkItemDiscountQueryRs(itemDiscountList, gResponse)
                ' First takes the single record the reply should hold and keeps the database
                ' UserData on it; an empty parse makes First throw, which the handler below logs.
                itemDiscountList.First.UserData = gUserData
                SendResponseToDatabase(itemDiscountList)
                ' Throughout this class gOperationResult is set just before each
                ' SetOperationFieldListID call, which is given the ListID of the row to mark.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemDiscountList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A not-found reply is logged twice, as a warning and as the error below; every
                ' failure here also goes to NewError under the record's ListID.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemDiscount is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ItemDiscount Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemDiscount table. ListID:" & _tempItemDiscount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Deletes one record in QuickBooks and, when gRefreshDatabase is set, its rows in the database.
    Private Sub DeleteRecords(_tempItemDiscount As ItemDiscount)
        Try
            ' In trial mode nothing is sent, counted or marked; only the warning is logged.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteListRecordFromQB(_tempItemDiscount.ListID, TableNameQB)
            ' The request and the response are recorded for every attempt, with any QuickBooks
            ' error text appended to the response.
            gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gResponse & gResponseQBError))
            ' "0" counts the deletion and raises RecordEvent against the delete total read in
            ' UpdateQB.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemDiscount.ListID, gMyName)
                ' gRefreshDatabase decides whether the database copy goes too; if not, the rows
                ' stay and only a warning is logged.
                If gRefreshDatabase Then
                    DeleteRecordRows(_tempItemDiscount.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemDiscount.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemDiscount. Record: " & _tempItemDiscount.ListID & ". " & gStatusMessage, gMyName)
                ' The row is marked "Error" only when gSetOperationFieldToResult is set; the
                ' failure is logged and recorded either way.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemDiscount table. ListID:" & _tempItemDiscount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Removes the database rows of one record: its own row and its items row.
    Private Sub DeleteRecordRows(_ListID As String)
        ' Same two tables as HandlesDeletedListFromQB, but here the itemdiscount row is removed
        ' before the items row.
        DeleteListRecordFromDB(TableNameDB, _ListID)
        DeleteListRecordFromDB("items", _ListID)
    End Sub

    'Sends one database row to QuickBooks as a new record; on success the row is replaced by the record QuickBooks returns, with its new ListID.
    Private Sub AddRecords(_tempItemDiscount As ItemDiscount, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' CheckBeforeSend_AddRq returns "" when the row can be sent, otherwise the message
            ' that is logged, recorded as the response and reported below.
            Dim _checkBeforeSend As String = _tempItemDiscount.CheckBeforeSend_AddRq()
            If _checkBeforeSend = "" Then
                ' The header is written first; BuildXml_AddRq then adds the body and returns "" on
                ' success or an error message, and only a clean body gets the footer and is sent.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _checkBeforeSend = _tempItemDiscount.BuildXml_AddRq()
                If _checkBeforeSend <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, _checkBeforeSend))
                    ' A body that fails to build marks the row "Error" in every case, while a
                    ' failed check before building marks it only when gSetOperationFieldToResult
                    ' is set.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the built XML and returns the reply; GetAttributesFromAddRs
                ' reads its status, which the checks below test.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' Provisional result: "Error" when QuickBooks sent error text, otherwise the
                ' severity; the success branch overwrites it with "Added" whenever it marks the
                ' row.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gResponse))
                ' Success needs a severity other than "Error" and a non-empty reply; it is counted
                ' against the add total read in UpdateQB.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        'the row stored under the database's ListID is replaced by the record of the add response
                        DeleteRecordRows(_tempItemDiscount.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        itemDiscountList = New List(Of ItemDiscount)
                        ' True parses the ItemDiscountAddRs element, so the rewritten row holds
                        ' what QuickBooks stored, including its ListID and EditSequence.
                        WalkItemDiscountQueryRs(itemDiscountList, gResponse, True)
                        itemDiscountList.First.UserData = gUserData
                        SendResponseToDatabase(itemDiscountList)
                        gOperationResult = "Added"
                        ' The mark goes to the ListID from the reply, because the row under the
                        ' database's ListID was deleted above.
                        SetOperationFieldListID(TableNameDB, itemDiscountList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemDiscount. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemDiscount table. ListID: " & _tempItemDiscount.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemDiscount table. ListID:" & _tempItemDiscount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends one edited database row to QuickBooks; on status 3200 the EditSequence is taken from the response and the request is sent again.
    Private Sub ModRecords(_tempItemDiscount As ItemDiscount, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _checkBeforeSend As String = _tempItemDiscount.CheckBeforeSend_ModRq()
            If _checkBeforeSend = "" Then
                ' The header, body and footer are rebuilt on every pass with the same request ID,
                ' so a retry differs only in the EditSequence copied from the last reply; the loop
                ' repeats for as long as QuickBooks keeps answering 3200. Example: one stale
                ' EditSequence gives two sends, the second carrying the current value.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkBeforeSend = _tempItemDiscount.BuildXml_ModRq()
                    If _checkBeforeSend <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, _checkBeforeSend))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    Dim _modRs As New List(Of ItemDiscount)
                    ' The fourth argument selects ItemDiscountModRs; First throws when the reply
                    ' holds no record, which ends the method in its handler.
                    WalkItemDiscountQueryRs(_modRs, gResponse, False, True)
                    _tempItemDiscount.EditSequence = _modRs.First.EditSequence
                Loop
                ' Same provisional result rule as in AddRecords, decided from the final reply
                ' after any retries.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before either marking branch, so both write the same
                    ' result; with neither flag set the row is not marked.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemDiscountList = New List(Of ItemDiscount)
                        ' The row is rewritten from the ModRs record with the database's UserData
                        ' kept, and marked under the ListID from the reply.
                        WalkItemDiscountQueryRs(itemDiscountList, gResponse, False, True)
                        itemDiscountList.First.UserData = gUserData
                        SendResponseToDatabase(itemDiscountList)
                        SetOperationFieldListID(TableNameDB, itemDiscountList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    ElseIf gSetOperationFieldToResult Then
                        SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemDiscount. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemDiscount.ListID, _checkBeforeSend))
                glog.LogEntry(gError, "ItemDiscount table. ListID: " & _tempItemDiscount.ListID & ". Error . " & _checkBeforeSend, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemDiscount.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemDiscount table. ListID:" & _tempItemDiscount.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Response into the database
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Writes parsed records to the database: each record's row (updated when it exists, inserted otherwise), then its row in the items table.
    'The connection must already be open; errors on one record are logged and the next record is written.
    Private Sub SendResponseToDatabase(_itemDiscountList As List(Of ItemDiscount))
        For Each _record As ItemDiscount In _itemDiscountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the write, so RecordEvent shows the number of the record being
                ' written, 1 of N for the first; a write that then fails still counts.
                gRecordSent += 1
                RaiseEvent StatusEvent("Sending to database: ItemDiscount")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' WriteRow keys on ListID; True counts as an updated row, False as an added one.
                ' Its last argument is False only when gSupportUserDataField is off, gAppendData
                ' is not empty and gTableHasRecords is False, as in a "del" populate of an empty
                ' table.
                If WriteRow(TableNameDB, "ListID", ItemDiscountColumns(_record), gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating database. ItemDiscount ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
        'each item is mirrored into the shared items table
        For Each _record As ItemDiscount In _itemDiscountList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Items get the FullName when set, otherwise the Name: FullName "" with Name
                ' "Promo" writes "Promo". This loop runs only after every itemdiscount row, so a
                ' cancel during the first loop writes no items rows.
                WriteItemsRow(_record.ListID, If(_record.FullName <> "", _record.FullName, _record.Name), TableNameDB, _record.BarCodeValue, _record.ExternalGUID)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating items table. ListID:" & _record.ListID & ". " & ex.Message, gMyName)
                NewError(TableNameQB, "SendResponseToDatabase", ex.Message)
            End Try
        Next
    End Sub

    'Columns of the itemdiscount table with the value each takes from the record, in the order they are written.
    'Each entry is {column, kind, value}; kind d=date, n=decimal, i=integer, b=boolean, t=text, k=text written only when set.
    Private Function ItemDiscountColumns(_row As ItemDiscount) As List(Of String())
        ' Column names follow the record's fields one to one, except LSData, which LSDataValue
        ' computes from TimeCreated and TimeModified; the two "k" entries come last.
        Return New List(Of String()) From {
            New String() {"ListID", "t", _row.ListID},
            New String() {"TimeCreated", "d", _row.TimeCreated},
            New String() {"TimeModified", "d", _row.TimeModified},
            New String() {"EditSequence", "t", _row.EditSequence},
            New String() {"Name", "t", _row.Name},
            New String() {"FullName", "t", _row.FullName},
            New String() {"IsActive", "b", _row.IsActive},
            New String() {"BarCodeValue", "t", _row.BarCodeValue},
            New String() {"AssignEvenIfUsed", "b", _row.AssignEvenIfUsed},
            New String() {"AllowOverride", "b", _row.AllowOverride},
            New String() {"ParentRef_ListID", "t", _row.ParentRef_ListID},
            New String() {"ParentRef_FullName", "t", _row.ParentRef_FullName},
            New String() {"ClassRef_ListID", "t", _row.ClassRef_ListID},
            New String() {"ClassRef_FullName", "t", _row.ClassRef_FullName},
            New String() {"Sublevel", "i", _row.Sublevel},
            New String() {"ItemDesc", "t", _row.ItemDesc},
            New String() {"SalesTaxCodeRef_ListID", "t", _row.SalesTaxCodeRef_ListID},
            New String() {"SalesTaxCodeRef_FullName", "t", _row.SalesTaxCodeRef_FullName},
            New String() {"DiscountRate", "n", _row.DiscountRate},
            New String() {"DiscountRatePercent", "n", _row.DiscountRatePercent},
            New String() {"AccountRef_ListID", "t", _row.AccountRef_ListID},
            New String() {"AccountRef_FullName", "t", _row.AccountRef_FullName},
            New String() {"ApplyAccountRefToExistingTxns", "b", _row.ApplyAccountRefToExistingTxns},
            New String() {"CustomField1", "t", _row.CustomField1},
            New String() {"CustomField2", "t", _row.CustomField2},
            New String() {"CustomField3", "t", _row.CustomField3},
            New String() {"CustomField4", "t", _row.CustomField4},
            New String() {"CustomField5", "t", _row.CustomField5},
            New String() {"CustomField6", "t", _row.CustomField6},
            New String() {"CustomField7", "t", _row.CustomField7},
            New String() {"CustomField8", "t", _row.CustomField8},
            New String() {"CustomField9", "t", _row.CustomField9},
            New String() {"CustomField10", "t", _row.CustomField10},
            New String() {"CustomField11", "t", _row.CustomField11},
            New String() {"CustomField12", "t", _row.CustomField12},
            New String() {"CustomField13", "t", _row.CustomField13},
            New String() {"CustomField14", "t", _row.CustomField14},
            New String() {"CustomField15", "t", _row.CustomField15},
            New String() {"ExternalGUID", "t", _row.ExternalGUID},
            New String() {"UserData", "k", _row.UserData},
            New String() {"LSData", "k", LSDataValue(_row.TimeCreated, _row.TimeModified)}}
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Walk Tree
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Parses the ItemDiscountQueryRs (or, with _AddRs/_ModRs, the AddRs/ModRs) of _Response, or of gResponse when none is given, into _itemDiscountList.
    Private Sub WalkItemDiscountQueryRs(_itemDiscountList As List(Of ItemDiscount), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim xmldoc As New XmlDocument
            ' With no XmlResolver, loading the response fetches no external DTDs or entities.
            xmldoc.XmlResolver = Nothing
            ' An empty _Response falls back to gResponse; if that is empty too, LoadXml throws and
            ' the handler below logs the error.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' _AddRs wins over _ModRs when both are True; with neither, the query element is read.
            If _AddRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemDiscountAddRs")
            ElseIf _ModRs Then
                nodelist = xmldoc.GetElementsByTagName("ItemDiscountModRs")
            Else
                nodelist = xmldoc.GetElementsByTagName("ItemDiscountQueryRs")
            End If
            If nodelist.Count > 0 Then
                ' The first matching element is kept in the global gResponseNode.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode comes from the last GetAttributes call
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The XPath "//ItemDiscountRet" searches from the document root, so it returns
                ' every ItemDiscountRet in the response, not only those below gResponseNode.
                Dim ListItemDiscountRet As XmlNodeList = gResponseNode.SelectNodes("//ItemDiscountRet")
                ' Records are added in document order; a cancel stops part way and leaves the
                ' records already added in the list.
                For rCtr As Integer = 0 To ListItemDiscountRet.Count - 1
                    If gCancel Then Exit Sub
                    WalkItemDiscountRet(ListItemDiscountRet.Item(rCtr), _itemDiscountList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemDiscount Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemDiscountQueryRs", ex.Message)
        End Try
    End Sub

    'Turns one ItemDiscountRet into a ItemDiscount and adds it to the list. A missing element leaves its field "".
    Private Sub WalkItemDiscountRet(ByVal ItemDiscountRet As XmlNode, _itemDiscountList As List(Of ItemDiscount))
        Try
            If gCancel Then Exit Sub
            If ItemDiscountRet Is Nothing Then Exit Sub
            Dim _record As New ItemDiscount
            With _record
                ' Each field is read only when its element exists; nested references are read by
                ' child paths such as ParentRef/ListID into flat fields like ParentRef_ListID.
                If ItemDiscountRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemDiscountRet.SelectSingleNode("./ListID").InnerText
                ' Both timestamps go through DateTimeFromQBToDB before they are stored on the
                ' record.
                If ItemDiscountRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemDiscountRet.SelectSingleNode("./TimeCreated").InnerText)
                If ItemDiscountRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ItemDiscountRet.SelectSingleNode("./TimeModified").InnerText)
                If ItemDiscountRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemDiscountRet.SelectSingleNode("./EditSequence").InnerText
                If ItemDiscountRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemDiscountRet.SelectSingleNode("./Name").InnerText
                If ItemDiscountRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ItemDiscountRet.SelectSingleNode("./FullName").InnerText
                If ItemDiscountRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemDiscountRet.SelectSingleNode("./IsActive").InnerText
                If ItemDiscountRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemDiscountRet.SelectSingleNode("./BarCodeValue").InnerText
                If ItemDiscountRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ItemDiscountRet.SelectSingleNode("./ParentRef/ListID").InnerText
                If ItemDiscountRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ItemDiscountRet.SelectSingleNode("./ParentRef/FullName").InnerText
                If ItemDiscountRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemDiscountRet.SelectSingleNode("./ClassRef/ListID").InnerText
                If ItemDiscountRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemDiscountRet.SelectSingleNode("./ClassRef/FullName").InnerText
                ' Sublevel, IsActive, DiscountRate and similar fields are assigned the element
                ' text directly; ItemDiscountColumns later tags them as integer, boolean or
                ' decimal for WriteRow.
                If ItemDiscountRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ItemDiscountRet.SelectSingleNode("./Sublevel").InnerText
                If ItemDiscountRet.SelectSingleNode("./ItemDesc") IsNot Nothing Then .ItemDesc = ItemDiscountRet.SelectSingleNode("./ItemDesc").InnerText
                If ItemDiscountRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemDiscountRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                If ItemDiscountRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemDiscountRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                If ItemDiscountRet.SelectSingleNode("./DiscountRate") IsNot Nothing Then .DiscountRate = ItemDiscountRet.SelectSingleNode("./DiscountRate").InnerText
                If ItemDiscountRet.SelectSingleNode("./DiscountRatePercent") IsNot Nothing Then .DiscountRatePercent = ItemDiscountRet.SelectSingleNode("./DiscountRatePercent").InnerText
                If ItemDiscountRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = ItemDiscountRet.SelectSingleNode("./AccountRef/ListID").InnerText
                If ItemDiscountRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = ItemDiscountRet.SelectSingleNode("./AccountRef/FullName").InnerText
                If ItemDiscountRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemDiscountRet.SelectSingleNode("./ExternalGUID").InnerText
                ' The DataExtRet nodes and the fifteen custom field properties go to
                ' SetCustomFieldByTableNameQB together with the table name.
                If ItemDiscountRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, ItemDiscountRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
            End With
            ' The record is added only when every read above succeeded; an exception drops this
            ' record alone, and the caller goes on with the next one.
            _itemDiscountList.Add(_record)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemDiscountRet", ex.Message)
        End Try
    End Sub

End Class
