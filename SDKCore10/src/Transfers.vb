' Moves QuickBooks transfer transactions between QuickBooks and a relational database, in both
' directions. Populate and RefreshFromQB send a request, parse the XML reply into Transfer objects
' through WalkTransferQueryRs and WalkTransferRet, and pass the list to SendResponseToDatabase,
' which picks an insert-or-update writer for the configured provider. UpdateQB reads rows flagged
' in the database and turns each one into an add, modify, delete or re-read against QuickBooks.
' The methods share state through module globals such as gResponse, gStatusCode, gRetCount and
' gCancel, so each request has to run before the parse or status check that reads its result.
' gCancel is polled between steps, and a method that sees it raises CancelEvent and returns.
Imports Enumerations
Imports System.Xml

''' <summary>
''' An instance holds one table's working lists and the queues for the block paths. The
''' multithreaded path resets its queues at the start, so a new run on the same instance does not
''' pick up blocks left from an earlier run.
''' </summary>
Public Class Transfers

    'Events
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised with two meanings. The database writers pass rows added plus rows updated against
    ''' gtotalRecord. The QuickBooks add, modify and delete paths pass that operation's own counter
    ''' against the expected count read from gTableList.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time a method finds gCancel set, just before it returns False or exits. In the
    ''' multithreaded populate it is raised after the producer thread has been aborted.
    ''' </summary>
    Public Event CancelEvent()

    'Lists
    Public transferList As New List(Of Transfer)
    ''' <summary>
    ''' Filled by UpdateQB from four database readers in a fixed order: refresh rows, then update
    ''' rows, then add rows, then delete rows. Records are processed in that same order.
    ''' </summary>
    Public transferListToUpd As New List(Of Transfer)

    'Table constants
    Public Const TableNameQB As String = "Transfer"
    Public Const TableNameDB As String = "transfer"
    Public Const EnumTableName As qbTableName = qbTableName.Transfer

    'Table capabilities
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    'Global variables
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Raw XML responses in the producer. Each response is enqueued and then taken again straight
    ''' away, with Peek for tracing and Dequeue for parsing, so it is parsed in the order it
    ''' arrived.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hands parsed blocks from the producer thread to the consumer loop. Every Enqueue and Dequeue
    ''' on it runs under SyncLock on the queue object itself, so both threads use the same lock.
    ''' </summary>
    Private mTransferParsedQueue As New Queue(Of List(Of Transfer))

    ''' <summary>
    ''' Full load of the table. It asks QuickBooks for a record count first and then chooses a
    ''' single request, a blocked iterator, or a threaded blocked iterator. It returns True on
    ''' success and also when QuickBooks reports nothing to load. It returns False on cancel, an
    ''' empty response, status "-1", a failed database connection or any exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Transfer Table.")
            RaiseEvent StatusEvent("Populating Transfer Table.")
            ' Resets the sent-record counter so that this table's progress starts from zero.
            gRecordSent = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' The gCancel check is repeated between every expensive step. A cancelled run raises
            ' CancelEvent and returns False before the next request or write begins.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The count comes back as text in gRetCount. The mode choice below is based on it.
            GetRecordCount(TableNameQB, qbTableName.Transfer)
            ' Selects the mode. Example: gRetCount "2500" with AmountRecordsPerQuery 500 gives
            ' 2500 > 500, so a block path is used. With "300", the branch falls through to the
            ' single request below. If TryParse fails it sets gtotalRecord to 0, and the single
            ' request runs as well.
            If gRetCount <> "0" Then
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If
                ' Reached only when the count fits into one request, or could not be parsed as a
                ' number.
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Asks for all records in one request. The reply is read from gResponse by the
                ' checks and the parse below.
                SendRequestToQB(TableNameQB, qbTableName.Transfer)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response ends the load as a failure. The reason logged is whatever
                ' gStatusMessage holds at that point.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Transfer: " & gStatusMessage)
                    Return False
                End If
                ' The checks below read gStatusCode and gStatusMessage after this call. A code
                ' other than "0" or "-1" skips both branches and reaches the message tests at the
                ' end of the method.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Transfer: " & gStatusMessage)
                    Return False
                End If
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' No response is passed, so the parser reads gResponse, which was filled by
                    ' the request above.
                    WalkTransferQueryRs(transferList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'If we check delete, we need to delete the record in the database
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB)
                    End If


                    ' The connection is opened only after the records are parsed and the table is
                    ' prepared. If it fails, CancelEvent is raised even though the user did not
                    ' cancel.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.")
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is set to the parsed count so that the RecordEvent progress from
                    ' the writer measures against the records actually sent.
                    gtotalRecord = transferList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(transferList)


                    Return True
                End If
            End If
            ' Also reached when gRetCount is "0". Both outcomes return True, so an empty or
            ' unsupported table is logged as a warning and does not stop the caller.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Transfer is empty or not supported for your version of QuickBooks. " & gStatusMessage)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Transfer Table. " & gStatusMessage)
                Return True
            End If

        Catch ex As Exception
            ' Any exception is logged, recorded through NewError, and turned into False.
            glog.LogEntry(gError, "Error Populating Transfer  Table. " & ex.Message)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The function has no As clause, so it returns Object. Populate's Boolean return converts the
    ''' boxed value back. The producer thread fetches and parses blocks, while this thread writes
    ''' each block to the database as it arrives.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim response As String = ""
        ' remainingRecord is copied from gtotalRecord before the producer thread starts. The
        ' producer later overwrites gtotalRecord, but that does not change this countdown. The
        ' loop also waits for blocks the producer still sends.
        Dim remainingRecord As Integer = gtotalRecord
        Try
            ' The queues and the counter are replaced so that blocks or counts from an earlier run
            ' on this instance are not consumed.
            mResponseQueue = New Queue(Of String)
            mTransferParsedQueue = New Queue(Of List(Of Transfer))
            mRecordCount = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Table preparation runs before the producer starts, so every block written later goes
            ' into the prepared table.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB)
            End If
            ' Starts GetRecordsFromQb on its own thread. From here on, gResponse, gRetCount and
            ' gtotalRecord are written by that thread.
            Dim t As New Threading.Thread(AddressOf GetRecordsFromQb)
            t.Start()
            ' The connection is opened while the producer is already fetching, so the first
            ' request overlaps with connecting. A failed connection returns False at this point.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop continues while the countdown is positive, the producer is alive, or blocks
            ' are waiting. The Exit Do below ends it once the producer has finished and the queue
            ' is empty, even if the countdown is still positive.
            Do While Not remainingRecord <= 0 OrElse t.IsAlive OrElse mTransferParsedQueue.Count > 0
                If gCancel Then
                    ' The producer is aborted before CancelEvent is raised. Its Catch recognises
                    ' the abort message and returns without logging an error.
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Until the producer queues a parsed block, the loop goes straight round again,
                ' checking only gCancel. Once the producer has ended and its last block is taken,
                ' the loop ends.
                If Not t.IsAlive AndAlso mTransferParsedQueue.Count = 0 Then Exit Do
                If mTransferParsedQueue.Count = 0 Then
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The countdown drops by the block size for each block, whatever that block really
                ' held. Example: a count of 2,200 with 500 per query is at or below zero after the
                ' fifth block, at -300.
                remainingRecord -= gTask.AmountRecordsPerQuery
                ' Locked because the producer may be enqueuing at the same moment.
                SyncLock mTransferParsedQueue
                    transferList = mTransferParsedQueue.Dequeue
                End SyncLock
                ' The block is written on this thread while the producer fetches the next one. The
                ' list is then replaced, so the written block is no longer referenced here.
                SendResponseToDatabase(transferList)
                transferList = New List(Of Transfer)
            Loop


            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Transfer  Table. " & ex.Message)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Producer for the multithreaded populate. It runs the QuickBooks iterator, parses each
    ''' response into its own list and queues it. It sets gtotalRecord and mRecordCount, raises no
    ''' CancelEvent, and on cancel simply returns, leaving the consumer to react.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tempTransferParsedList As New List(Of Transfer)
        Try
            ' Passing True starts a new iterator. The results come back through gResponse,
            ' gRetCount, gIteratorRemainingCount and gIteratorID.
            GetRecordAndDataStart(TableNameQB, qbTableName.Transfer, True)
            mResponseQueue.Enqueue(gResponse)
            ' The first request starts the iterator. The total is the records returned plus those
            ' QuickBooks reports as still remaining. Example: 500 returned and 1,700 remaining
            ' gives 2,200, and the loop below runs until mRecordCount reaches 2,200, or until a
            ' block comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' The trace receives the raw response text before it is parsed. The parse then takes
            ' the response from the queue directly instead of from gResponse.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkTransferQueryRs(tempTransferParsedList, mResponseQueue.Dequeue)
            ' The first block is queued under the shared lock so that the consumer can start
            ' writing it at once.
            SyncLock mTransferParsedQueue
                mTransferParsedQueue.Enqueue(tempTransferParsedList)
            End SyncLock
            ' A new list is assigned so that the block already queued is not added to by the next
            ' parse.
            tempTransferParsedList = New List(Of Transfer)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel is handled by a silent return. The consumer sees gCancel on its own, aborts
            ' this thread and raises CancelEvent.
            If gCancel Then Return
            Do While mRecordCount < gtotalRecord
                If gCancel Then Return
                Do While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                Loop
                ' Passing False with gIteratorID continues the iterator started above instead of
                ' opening a new one.
                GetRecordAndDataStart(TableNameQB, qbTableName.Transfer, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                ' Each block gets a fresh list, so every queued list belongs only to the consumer
                ' once it is queued.
                tempTransferParsedList = New List(Of Transfer)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkTransferQueryRs(tempTransferParsedList, mResponseQueue.Dequeue)
                SyncLock mTransferParsedQueue
                    mTransferParsedQueue.Enqueue(tempTransferParsedList)
                End SyncLock
                ' The count advances by the size of this block. An empty block is still queued, as
                ' an empty list, before the loop exits, so the consumer simply writes nothing for
                ' it.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit Do
            Loop

        Catch ex As Exception
            ' An abort or a cancel ends the thread without an error entry. Any other failure is
            ' logged and recorded, and the blocks already queued still reach the consumer.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Return
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Transfer  Table. " & ex.Message)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Single-threaded blocked populate. It fetches one block, parses it, writes it and traces
    ''' progress, then asks the same iterator for the next block until the expected total is
    ''' reached. It returns False on cancel, on a failed connection or on an exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first request starts the iterator. Its block is parsed from gResponse on the
            ' next steps.
            GetRecordAndDataStart(TableNameQB, qbTableName.Transfer, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkTransferQueryRs(transferList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'If we check delete, we need to delete the record in the database
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transfer Table. NO database connection.")
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first block is written before gtotalRecord is recomputed, so progress events
            ' during this write use the count that Populate parsed from GetRecordCount.
            SendResponseToDatabase(transferList)
            ' The expected total becomes the records returned plus those the iterator reports as
            ' remaining. Example: 500 and 1,700 give 2,200, and with 500 already counted the loop
            ' below runs until mRecordCount reaches 2,200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)
            ' The trace receives the running record count as text, not the response.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord

                ' Each block gets a fresh list, so the writer only sees the records of this block.
                transferList = New List(Of Transfer)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Continues the existing iterator through gIteratorID.
                GetRecordAndDataStart(TableNameQB, qbTableName.Transfer, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' mRecordCount grows by the number returned in each block, and the loop ends once
                ' it reaches gtotalRecord, or when a block comes back empty.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit Do
                ' Only a non-empty block is parsed and written. Its records are written before the
                ' next request is made.
                WalkTransferQueryRs(transferList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(transferList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop


            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Transfer  Table. " & ex.Message)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load. An optional pass over deleted transactions runs first, then a single
    ''' refresh request whose records are written through the same writers as a full populate.
    ''' Unlike Populate, a reply with no matching records returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Transfer Table.")
            RaiseEvent StatusEvent("Refreshing Transfer Table.")
            gRecordSent = 0

            transferList = New List(Of Transfer)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are processed before the refresh query. Any exception in that
            ' pass is caught inside HandlesDeletedTxnFromQB, so the refresh continues.
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Transfer)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Transfer: " & gStatusMessage)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Transfer: " & gStatusMessage)
                Return False
            End If
            If gStatusCode = "0" Then
                ' The trace is saved before parsing, while gResponse still holds this refresh
                ' reply.
                TraceRefreshSave(TableNameQB)
                WalkTransferQueryRs(transferList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total is set to the parsed count so that writer progress measures against
                ' this refresh only.
                gtotalRecord = transferList.Count
                gRecordSent = 0
                SendResponseToDatabase(transferList)


                Return True
            End If
            ' All three outcomes return False. Only the log level and the text differ: the two
            ' no-match messages are informational, anything else is an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Transfer table records haven't changed since the last populate or refresh ran to the database.")
                Return False
            ElseIf gStatusMessage = "Transfer table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Transfer table. " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Transfer table. " & ex.Message)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function




    ''' <summary>
    ''' Asks QuickBooks for deleted transfer transactions and mirrors them in the database.
    ''' Depending on two flags, the deleted rows are removed, the deletion records are stored, or
    ''' both. Errors are logged and swallowed, so the calling refresh goes on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Transfer)
            GetAttributesTxnDeleted()
            ' Rows are removed or recorded only when the deleted-transaction reply reports
            ' success. Any other code leaves the database unchanged.
            If gStatusCode = "0" Then ' QB Return response is success
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' success starts as True once and is passed to both delete calls. The
                    ' TxnDeleted log entry is written only when it is still True after them.
                    Dim success As Boolean = True
                    For Each txnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        ' Each deleted TxnID is removed both from this table and from the
                        ' transaction table.
                        DeleteTxnRecordFromDB(TableNameDB, txnDeletedRet.TxnID, success)
                        DeleteTxnRecordFromDB("transaction", txnDeletedRet.TxnID, success)
                        If success Then glog.LogEntry(gInfo, txnDeletedRet.PrintData, "TxnDeleted")
                    Next
                End If

                ' Checked independently of the delete flag above, so both actions can run in the
                ' same pass.
                If gSendDeletedRecordsToDatabase Then
                    For Each txnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(txnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Transfer table. " & ex.Message)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. It gathers flagged rows from four readers
    ''' into one list and dispatches each by its Operation value. Failures are per record: a failing
    ''' record is logged and the loop moves on. It returns False only on cancel or on an exception
    ''' outside the per-record handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Transfer table.")
            Dim requestID As Integer
            RaiseEvent StatusEvent("Updating to QuickBooks. Transfer table.")
            gRecordSent = 0
            ' requestID starts at 1 and becomes the request number written into each add or modify
            ' header.
            requestID = 1
            ' The request and response XML lists are restarted for this run. They hold TxnID and
            ' XML pairs for every record sent.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            transferListToUpd = New List(Of Transfer)
            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The first reader returns rows marked for refresh. A Nothing reader is skipped
            ' without error.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempTransfer As New Transfer
                    tempTransfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(tempTransfer)
                End While

                'Close data reader object
                dataReaderObject.Close()
            End If

            'Add records to update from the database to the Update list
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            ' Rows marked for update are appended after the refresh rows.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempTransfer As New Transfer
                    tempTransfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(tempTransfer)
                End While

                'Close data reader object
                dataReaderObject.Close()
            End If

            'Add records to add from the database to the Update list
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' Rows marked for add come next.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempTransfer As New Transfer
                    tempTransfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(tempTransfer)
                End While

                'Close data reader object
                dataReaderObject.Close()
            End If

            'Add Delete records from the database to the Update list
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            ' Rows marked for delete come last, so deletes are sent after all other operations.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempTransfer As New Transfer
                    tempTransfer.SetDataFromDB(dataReaderObject)
                    transferListToUpd.Add(tempTransfer)
                End While

                'Close data reader object
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The expected counts are looked up by gCurrentTableNameDB, not by TableNameDB, so
            ' they are right only if the caller has set the current table to this one.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _TempTransfer As Transfer In transferListToUpd
                Try
                    ' Set before dispatch because the helpers read these globals. RefreshRecords
                    ' queries by gIDKEYUpdating and restores gUserData into the refreshed row.
                    gIDKEYUpdating = _TempTransfer.TxnID
                    gUserData = _TempTransfer.UserData
                    ' Operation values are compared exactly and in lower case. A value other than
                    ' these four sends nothing, but it still consumes a request ID.
                    If _TempTransfer.Operation = "delete" Then DeleteRecords(_TempTransfer)
                    If _TempTransfer.Operation = "add" Then AddRecords(_TempTransfer, requestID)
                    If _TempTransfer.Operation = "update" Then ModRecords(_TempTransfer, requestID)
                    If _TempTransfer.Operation = "refresh" Then RefreshRecords(_TempTransfer)
                    ' The ID advances on success and also on failure, so it stays one per record.
                    ' Example: three records get 1, 2 and 3 even if the second one throws.
                    requestID = requestID + 1
                Catch ex As Exception
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Transfer table. TxnID:" & _TempTransfer.TxnID & ". " & ex.Message)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each record, so the record in progress always finishes
                ' first.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved only when the loop completes. A cancel or an outer
            ' exception skips it.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Transfer table. " & ex.Message)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Re-reads one transaction from QuickBooks by TxnID and overwrites its database row, keeping
    ''' the row's UserData and marking the row as Refreshed. Failures are logged and recorded, not
    ''' thrown.
    ''' </summary>
    Private Sub RefreshRecords(_TempTransfer As Transfer)
        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' Queries by gIDKEYUpdating, which UpdateQB set to this record's TxnID just before the
            ' call.
            SendRequestToQB_TxnID(TableNameQB, qbTableName.Transfer, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' Success means the severity is not "Error" and the response is not empty.
            If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                transferList = New List(Of Transfer)
                WalkTransferQueryRs(transferList, gResponse)
                ' The QuickBooks reply carries no UserData, since WalkTransferRet never sets it,
                ' so the value read from the database row is copied back before writing. If the
                ' reply holds no TransferRet, First throws and the Catch below logs it.
                transferList.First().UserData = gUserData
                SendResponseToDatabase(transferList)
                gOperationResult = "Refreshed"
                ' The operation field is set using the TxnID from the QuickBooks reply.
                SetOperationFieldTxnID(TableNameDB, transferList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match reply is logged as a warning and then also as an error below, so it
                ' is both logged and recorded through NewError.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Transfer is empty or not supported for your version of QuickBooks. " & gStatusMessage)
                End If
                glog.LogEntry(gError, "Error Refreshing database Transfer Table. " & gStatusMessage)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Transfer table. TxnID:" & _TempTransfer.TxnID & ". " & ex.Message)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one transaction in QuickBooks and, when gRefreshDatabase is set, its database row
    ''' too. On failure the row can be marked Error. Trial mode blocks this path before any request
    ''' is sent.
    ''' </summary>
    Private Sub DeleteRecords(_TempTransfer As Transfer)
        Try
            ' In trial mode it returns before any request, so the row is left as it is and no
            ' counters change.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.")
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteTxnRecordFromQB(_TempTransfer.TxnID, TableNameQB)
            ' The request and response are recorded whatever the outcome. Any QuickBooks error
            ' text is appended to the response so that both appear in one entry.
            gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gResponse + gResponseQBError))

            ' Only status "0" counts as a deleted record. Any other code goes to the error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _TempTransfer.TxnID)

                ' The database row is removed only when the task also refreshes the database.
                ' Otherwise it is left in place and a warning is logged.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _TempTransfer.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _TempTransfer.TxnID)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed")
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Transfer. Record: " & _TempTransfer.TxnID & ". " & gStatusMessage)
                ' Unlike the add and modify failure paths, the Error mark is written only when
                ' gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Transfer table. TxnID:" & _TempTransfer.TxnID & ". " & ex.Message)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    ''' <summary>
    ''' Sends one database row to QuickBooks as a new transaction. It validates the row, builds the
    ''' XML, sends it, records the request and response, and on success either replaces the row with
    ''' the one QuickBooks returned or marks it Added. Validation and send failures mark the row
    ''' Error.
    ''' </summary>
    Private Sub AddRecords(_TempTransfer As Transfer, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim checkStr As String = ""
            ' An empty string means the row passed validation. Any other text is the error message
            ' and takes the Else branch at the end.
            checkStr = _TempTransfer.CheckBeforeSend_AddRq
            If checkStr = "" Then
                ' The header carries requestID, so each add in a run has its own request number.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result (BuildXml_AddRq has logged and recorded the error) ends this
                ' record here, and the row is marked as a failed add.
                checkStr = _TempTransfer.BuildXml_AddRq()
                If checkStr <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, checkStr))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest returns the raw reply, and GetAttributesFromAddRs then fills the
                ' status globals used below.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult starts as Error or the reply severity. The success paths below
                ' overwrite it with Added before any row is marked.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gResponse))
                ' Success means a non-empty response whose severity is not "Error", so warnings
                ' count as success. Only a successful request is counted.
                If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The row is deleted under its old TxnID before the reply's record is
                        ' written. The new row is then keyed by the TxnID QuickBooks returned, so
                        ' the old row does not remain beside it.
                        DeleteTxnRecordFromDB(TableNameDB, _TempTransfer.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        transferList = New List(Of Transfer)
                        ' With _AddRs True the parser reads the TransferAddRs element of the reply
                        ' instead of a query response.
                        WalkTransferQueryRs(transferList, gResponse, True)
                        transferList.First().UserData = gUserData
                        SendResponseToDatabase(transferList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, transferList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the row keeps its old TxnID and is marked
                        ' Added only if results are being written back.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                        End If
                    End If
                Else
                    ' A send failure always marks the row Error, whether or not
                    ' gSetOperationFieldToResult is set.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Transfer. " & gStatusMessage)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A validation failure sends nothing. The validation text is recorded as the
                ' response for this TxnID.
                gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, checkStr))
                glog.LogEntry(gError, "Transfer table. TxnID: " & _TempTransfer.TxnID & ". Error . " & checkStr)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", checkStr, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Transfer table. TxnID:" & _TempTransfer.TxnID & ". " & ex.Message)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one database row to QuickBooks as a modification. If QuickBooks answers with status
    ''' 3200, it takes the EditSequence from the reply and sends again. On success it refreshes the
    ''' row from the reply or marks it Updated, and failures mark it Error.
    ''' </summary>
    Private Sub ModRecords(_TempTransfer As Transfer, _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim checkStr As String = ""
            Dim fromDB As String = ""
            fromDB = _TempTransfer.CheckBeforeSend_ModRq
            If fromDB = "" Then
                ' Each pass rebuilds the whole request with the same requestID, so a retry differs
                ' only in the EditSequence carried by the record.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty result (BuildXml_ModRq has logged and recorded the error) ends
                    ' this record here, and the row is marked as a failed modify.
                    checkStr = _TempTransfer.BuildXml_ModRq()
                    If checkStr <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, checkStr))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' On 3200 the reply is parsed as a modify response, and its EditSequence
                    ' replaces the record's. The loop then sends again, and keeps going for as
                    ' long as 3200 comes back. Any other code leaves the loop.
                    If gStatusCode = "3200" Then
                        Dim editSequenceList As New List(Of Transfer)
                        WalkTransferQueryRs(editSequenceList, gResponse, False, True)
                        _TempTransfer.EditSequence = editSequenceList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' gOperationResult is provisional here. Both success paths below replace it with
                ' Updated.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gResponse))
                ' Success means a non-empty response whose severity is not "Error", so warnings
                ' count as success. Only a successful request is counted.
                If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Set before the branch so that the refresh path writes Updated through
                    ' SetOperationFieldTxnID.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        transferList = New List(Of Transfer)
                        ' The modify reply is parsed with _ModRs True, UserData is restored from
                        ' the database row, and the returned record is written over the existing
                        ' row.
                        WalkTransferQueryRs(transferList, gResponse, False, True)
                        transferList.First().UserData = gUserData
                        SendResponseToDatabase(transferList)
                        SetOperationFieldTxnID(TableNameDB, transferList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Transfer. " & gStatusMessage)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A validation failure sends nothing. The validation text stands in the response
                ' list for this TxnID.
                gRequestXmlList.Add(Tuple.Create(_TempTransfer.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_TempTransfer.TxnID, fromDB))
                glog.LogEntry(gError, "Transfer table. TxnID: " & _TempTransfer.TxnID & ". Error . " & fromDB)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _TempTransfer.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", fromDB, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Transfer table. TxnID:" & _TempTransfer.TxnID & ". " & ex.Message)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub


    ''' <summary>
    ''' Routes a parsed list to the writer for the configured database type. Azure uses the SQL
    ''' Server writer. Any other type writes nothing. An exception here is only logged, with no
    ''' NewError entry.
    ''' </summary>
    Private Sub SendResponseToDatabase(_transferList As List(Of Transfer))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_transferList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_transferList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_transferList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_transferList)
                Case DatabaseType.Oracle
                    OraclePopulate(_transferList)

            End Select

        Catch ex As Exception

            glog.LogEntry(gError, "Error Sending Transfer Response to database. " & ex.Message)


        End Try

    End Sub

    ''' <summary>
    ''' Access insert-or-update for each record. A count query decides between UPDATE and INSERT,
    ''' and only fields with text are bound. Each record has its own Try, so one bad value or failed
    ''' statement skips that record only.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _transferList As List(Of Transfer))

        Dim oCmd As String = ""
        Dim sCommand As String = ""
        Dim sColumns As String = ""
        Dim sValues As String = ""
        Dim objCount As Object = 0

        For Each _Transfer As Transfer In _transferList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Counts each record attempted, including those whose SQL later fails.
                gRecordSent += 1
                sCommand = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")

                ' The existence check runs if UserData is supported, if gAppendData is empty, or
                ' if the table already has records. None of these changes inside the loop, so when
                ' the test is false objCount stays 0 and every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    oCmd = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    commandAccess = New OleDb.OleDbCommand(oCmd, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                    objCount = commandAccess.ExecuteScalar()
                End If

                ' objCount is an Object, so the comparison is late-bound and accepts whichever
                ' numeric type the provider returns for COUNT(*).
                If (objCount > 0) Then

                    sCommand = "UPDATE transfer Set "

                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is added without a leading comma and every later field with
                        ' one. The Replace below removes the stray comma when TimeCreated is
                        ' empty.
                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sCommand = sCommand & "TimeCreated=@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sCommand = sCommand & ",TimeModified=@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sCommand = sCommand & ",EditSequence=@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            ' Int32.Parse and the Convert calls throw on text that is not a number
                            ' or a date. The per-record Catch then logs the record and its SQL,
                            ' and moves on.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sCommand = sCommand & ",TxnNumber=@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sCommand = sCommand & ",TxnDate=@TxnDate"
                        End If
                        ' The account, class and memo fields are always assigned. An empty value
                        ' binds DBNull, so a cleared field in QuickBooks clears the column. The
                        ' dates, amounts, balances, EditSequence, TxnNumber and UserData are set
                        ' only when present, and otherwise keep their stored values.
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sCommand = sCommand & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sCommand = sCommand & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_ListID=@ClassRef_ListID"
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_FullName=@ClassRef_FullName"
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sCommand = sCommand & ",Amount=@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _Transfer.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The brackets quote the Memo column name as an identifier in Access SQL.
                        sCommand = sCommand & ",[Memo]=@FooMemo"
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sCommand = sCommand & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty, the text begins "UPDATE transfer Set
                        ' ,TimeModified=@TimeModified", and the Replace turns it into "UPDATE
                        ' transfer Set TimeModified=@TimeModified".
                        sCommand = sCommand.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        ' OleDb binds parameters by position, not by name, so @TxnID is added last
                        ' to match the WHERE clause at the end. Any new field must be added in the
                        ' same order as its text.
                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sCommand = sCommand & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else

                    ' INSERT names only the fields that have text. TxnID goes first without a
                    ' comma, giving for example "INSERT INTO transfer ( TxnID,TxnDate,Amount )
                    ' VALUES ( @TxnID,@TxnDate,@Amount )".
                    sColumns = ""
                    sValues = ""
                    sCommand = "INSERT INTO transfer ( "

                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sColumns = sColumns & "TxnID"
                            sValues = sValues & "@TxnID"
                        End If
                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sColumns = sColumns & ",TimeCreated"
                            sValues = sValues & ",@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sColumns = sColumns & ",TimeModified"
                            sValues = sValues & ",@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sColumns = sColumns & ",EditSequence"
                            sValues = sValues & ",@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sColumns = sColumns & ",TxnNumber"
                            sValues = sValues & ",@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sColumns = sColumns & ",TxnDate"
                            sValues = sValues & ",@TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                            sColumns = sColumns & ",TransferFromAccountRef_ListID"
                            sValues = sValues & ",@TransferFromAccountRef_ListID"
                        End If
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                            sColumns = sColumns & ",TransferFromAccountRef_FullName"
                            sValues = sValues & ",@TransferFromAccountRef_FullName"
                        End If
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sColumns = sColumns & ",FromAccountBalance"
                            sValues = sValues & ",@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                            sColumns = sColumns & ",TransferToAccountRef_ListID"
                            sValues = sValues & ",@TransferToAccountRef_ListID"
                        End If
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                            sColumns = sColumns & ",TransferToAccountRef_FullName"
                            sValues = sValues & ",@TransferToAccountRef_FullName"
                        End If
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sColumns = sColumns & ",ToAccountBalance"
                            sValues = sValues & ",@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                            sColumns = sColumns & ",ClassRef_ListID"
                            sValues = sValues & ",@ClassRef_ListID"
                        End If
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                            sColumns = sColumns & ",ClassRef_FullName"
                            sValues = sValues & ",@ClassRef_FullName"
                        End If
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sColumns = sColumns & ",Amount"
                            sValues = sValues & ",@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _Transfer.Memo)
                            sColumns = sColumns & ",[Memo]"
                            sValues = sValues & ",@FooMemo"
                        End If
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sColumns = sColumns & ",UserData"
                            sValues = sValues & ",@UserData"
                        End If

                        sCommand = sCommand & sColumns & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1

                End If

                ' Progress reports rows added plus rows updated, across all calls since those
                ' counters were last reset, against gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log entry includes the SQL text built so far, so a failing statement can be
                ' read back from the log.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _Transfer.TxnID & ". " & sCommand & " " & ex.Message)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' SQL Server and Azure insert-or-update with the same statement shape as the Access writer.
    ''' SqlClient matches @ parameters by name, so the order of Add calls does not affect binding
    ''' here.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _transferList As List(Of Transfer))

        Dim oCmd As String = ""
        Dim sCommand As String = ""
        Dim sColumns As String = ""
        Dim sValues As String = ""
        Dim objCount As Object = 0

        For Each _Transfer As Transfer In _transferList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sCommand = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")

                ' The same three-way test as the Access writer decides whether the count query
                ' runs.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    oCmd = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(oCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                    objCount = commandSQL.ExecuteScalar()
                End If

                ' Late-bound comparison of the COUNT result, whose boxed type depends on the
                ' provider.
                If (objCount > 0) Then

                    sCommand = "UPDATE transfer Set "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sCommand = sCommand & "TimeCreated=@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sCommand = sCommand & ",TimeModified=@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sCommand = sCommand & ",EditSequence=@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sCommand = sCommand & ",TxnNumber=@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sCommand = sCommand & ",TxnDate=@TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sCommand = sCommand & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sCommand = sCommand & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_ListID=@ClassRef_ListID"
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_FullName=@ClassRef_FullName"
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sCommand = sCommand & ",Amount=@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _Transfer.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The brackets quote the Memo column name as an identifier in SQL Server
                        ' syntax.
                        sCommand = sCommand & ",[Memo]=@FooMemo"
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sCommand = sCommand & ",UserData=@UserData"
                        End If

                        ' Removes the leading comma when TimeCreated was empty, in the same way as
                        ' the Access writer.
                        sCommand = sCommand.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sCommand = sCommand & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else

                    sColumns = ""
                    sValues = ""
                    sCommand = "INSERT INTO transfer ( "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID opens the column list when present. The other fields follow with a
                        ' leading comma each.
                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sColumns = sColumns & "TxnID"
                            sValues = sValues & "@TxnID"
                        End If
                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sColumns = sColumns & ",TimeCreated"
                            sValues = sValues & ",@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sColumns = sColumns & ",TimeModified"
                            sValues = sValues & ",@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sColumns = sColumns & ",EditSequence"
                            sValues = sValues & ",@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sColumns = sColumns & ",TxnNumber"
                            sValues = sValues & ",@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sColumns = sColumns & ",TxnDate"
                            sValues = sValues & ",@TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                            sColumns = sColumns & ",TransferFromAccountRef_ListID"
                            sValues = sValues & ",@TransferFromAccountRef_ListID"
                        End If
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                            sColumns = sColumns & ",TransferFromAccountRef_FullName"
                            sValues = sValues & ",@TransferFromAccountRef_FullName"
                        End If
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sColumns = sColumns & ",FromAccountBalance"
                            sValues = sValues & ",@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                            sColumns = sColumns & ",TransferToAccountRef_ListID"
                            sValues = sValues & ",@TransferToAccountRef_ListID"
                        End If
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                            sColumns = sColumns & ",TransferToAccountRef_FullName"
                            sValues = sValues & ",@TransferToAccountRef_FullName"
                        End If
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sColumns = sColumns & ",ToAccountBalance"
                            sValues = sValues & ",@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                            sColumns = sColumns & ",ClassRef_ListID"
                            sValues = sValues & ",@ClassRef_ListID"
                        End If
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                            sColumns = sColumns & ",ClassRef_FullName"
                            sValues = sValues & ",@ClassRef_FullName"
                        End If
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sColumns = sColumns & ",Amount"
                            sValues = sValues & ",@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _Transfer.Memo)
                            sColumns = sColumns & ",[Memo]"
                            sValues = sValues & ",@FooMemo"
                        End If
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sColumns = sColumns & ",UserData"
                            sValues = sValues & ",@UserData"
                        End If

                        sCommand = sCommand & sColumns & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1

                End If

                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' Logs the record's TxnID and the SQL text, then continues with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _Transfer.TxnID & ". " & sCommand & " " & ex.Message)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' MySQL insert-or-update with the same shape as the SQL Server writer. The Memo column is
    ''' written unbracketed, and parameters are matched by their @ names.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _transferList As List(Of Transfer))

        Dim oCmd As String = ""
        Dim sCommand As String = ""
        Dim sColumns As String = ""
        Dim sValues As String = ""
        Dim objCount As Object = 0

        For Each _Transfer As Transfer In _transferList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sCommand = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")

                ' Same existence-check conditions as the other writers.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    oCmd = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(oCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                    objCount = commandMySQL.ExecuteScalar()
                End If

                ' MySQL returns COUNT(*) as a 64-bit integer. The late-bound comparison accepts it
                ' just like the Int32 from the other providers.
                If (objCount > 0) Then

                    sCommand = "UPDATE transfer Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sCommand = sCommand & "TimeCreated=@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sCommand = sCommand & ",TimeModified=@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sCommand = sCommand & ",EditSequence=@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sCommand = sCommand & ",TxnNumber=@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sCommand = sCommand & ",TxnDate=@TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sCommand = sCommand & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sCommand = sCommand & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_ListID=@ClassRef_ListID"
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sCommand = sCommand & ",ClassRef_FullName=@ClassRef_FullName"
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sCommand = sCommand & ",Amount=@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _Transfer.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        ' Memo is always set, with DBNull when empty, so a cleared memo clears the
                        ' column.
                        sCommand = sCommand & ",Memo=@Memo"
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sCommand = sCommand & ",UserData=@UserData"
                        End If

                        ' Strips the leading comma left when TimeCreated is empty.
                        sCommand = sCommand.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sCommand = sCommand & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else

                    sColumns = ""
                    sValues = ""
                    sCommand = "INSERT INTO transfer ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If _Transfer.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _Transfer.TxnID)
                            sColumns = sColumns & "TxnID"
                            sValues = sValues & "@TxnID"
                        End If
                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated))
                            sColumns = sColumns & ",TimeCreated"
                            sValues = sValues & ",@TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transfer.TimeModified))
                            sColumns = sColumns & ",TimeModified"
                            sValues = sValues & ",@TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _Transfer.EditSequence)
                            sColumns = sColumns & ",EditSequence"
                            sValues = sValues & ",@EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_Transfer.TxnNumber))
                            sColumns = sColumns & ",TxnNumber"
                            sValues = sValues & ",@TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transfer.TxnDate))
                            sColumns = sColumns & ",TxnDate"
                            sValues = sValues & ",@TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID)
                            sColumns = sColumns & ",TransferFromAccountRef_ListID"
                            sValues = sValues & ",@TransferFromAccountRef_ListID"
                        End If
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName)
                            sColumns = sColumns & ",TransferFromAccountRef_FullName"
                            sValues = sValues & ",@TransferFromAccountRef_FullName"
                        End If
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance))
                            sColumns = sColumns & ",FromAccountBalance"
                            sValues = sValues & ",@FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID)
                            sColumns = sColumns & ",TransferToAccountRef_ListID"
                            sValues = sValues & ",@TransferToAccountRef_ListID"
                        End If
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName)
                            sColumns = sColumns & ",TransferToAccountRef_FullName"
                            sValues = sValues & ",@TransferToAccountRef_FullName"
                        End If
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance))
                            sColumns = sColumns & ",ToAccountBalance"
                            sValues = sValues & ",@ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _Transfer.ClassRef_ListID)
                            sColumns = sColumns & ",ClassRef_ListID"
                            sValues = sValues & ",@ClassRef_ListID"
                        End If
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _Transfer.ClassRef_FullName)
                            sColumns = sColumns & ",ClassRef_FullName"
                            sValues = sValues & ",@ClassRef_FullName"
                        End If
                        If _Transfer.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transfer.Amount))
                            sColumns = sColumns & ",Amount"
                            sValues = sValues & ",@Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _Transfer.Memo)
                            sColumns = sColumns & ",Memo"
                            sValues = sValues & ",@Memo"
                        End If
                        If _Transfer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transfer.UserData)
                            sColumns = sColumns & ",UserData"
                            sValues = sValues & ",@UserData"
                        End If

                        ' Example result: "INSERT INTO transfer ( TxnID,Amount ) VALUES (
                        ' @TxnID,@Amount )" for a record with only those two fields.
                        sCommand = sCommand & sColumns & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1

                End If

                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _Transfer.TxnID & ". " & sCommand & " " & ex.Message)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Oracle insert-or-update using colon bind variables. In the UPDATE, every field including the
    ''' account, class and memo fields is set only when it has text, so an empty value leaves the
    ''' stored column as it is. TxnNumber is bound as text, not parsed.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _transferList As List(Of Transfer))

        Dim oCmd As String = ""
        Dim sCommand As String = ""
        Dim sColumns As String = ""
        Dim sValues As String = ""
        Dim objCount As Object = 0

        For Each _Transfer As Transfer In _transferList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sCommand = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Bind variables use a colon in the SQL, while the OracleParameter names omit
                    ' it.
                    oCmd = "SELECT COUNT(*) FROM transfer WHERE TxnID = :TxnID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(oCmd, oConnOracle)
                    ' ODP.NET binds by position by default, so the order of Add calls must follow
                    ' the order of the placeholders in the text.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _Transfer.TxnID))
                    objCount = commandOracle.ExecuteScalar()
                End If

                If (objCount > 0) Then

                    sCommand = "UPDATE transfer Set "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated)))
                            sCommand = sCommand & "TimeCreated=:TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_Transfer.TimeModified)))
                            sCommand = sCommand & ",TimeModified=:TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _Transfer.EditSequence))
                            sCommand = sCommand & ",EditSequence=:EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            ' TxnNumber is passed as text, while the other writers parse it with
                            ' Int32.Parse first. Any conversion is left to the provider and the
                            ' column type.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", _Transfer.TxnNumber))
                            sCommand = sCommand & ",TxnNumber=:TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(_Transfer.TxnDate)))
                            sCommand = sCommand & ",TxnDate=:TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID))
                            sCommand = sCommand & ",TransferFromAccountRef_ListID=:TransferFromAccountRef_ListID"
                        End If
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName))
                            sCommand = sCommand & ",TransferFromAccountRef_FullName=:TransferFromAccountRef_FullName"
                        End If
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance)))
                            sCommand = sCommand & ",FromAccountBalance=:FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID))
                            sCommand = sCommand & ",TransferToAccountRef_ListID=:TransferToAccountRef_ListID"
                        End If
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName))
                            sCommand = sCommand & ",TransferToAccountRef_FullName=:TransferToAccountRef_FullName"
                        End If
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance)))
                            sCommand = sCommand & ",ToAccountBalance=:ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", _Transfer.ClassRef_ListID))
                            sCommand = sCommand & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", _Transfer.ClassRef_FullName))
                            sCommand = sCommand & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If _Transfer.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(_Transfer.Amount)))
                            sCommand = sCommand & ",Amount=:Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", _Transfer.Memo))
                            sCommand = sCommand & ",Memo=:Memo"
                        End If
                        If _Transfer.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _Transfer.UserData))
                            sCommand = sCommand & ",UserData=:UserData"
                        End If

                        ' Removes the stray comma when TimeCreated is empty, as in the other
                        ' writers.
                        sCommand = sCommand.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        If _Transfer.TxnID <> "" Then
                            ' TxnID is added after every SET parameter, matching its position at
                            ' the end of the statement for positional binding.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _Transfer.TxnID))
                            sCommand = sCommand & " WHERE TxnID=:TxnID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else

                    sColumns = ""
                    sValues = ""
                    sCommand = "INSERT INTO transfer ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        If _Transfer.TxnID <> "" Then
                            ' In the INSERT, TxnID is both the first column and the first
                            ' parameter, so position and text stay aligned.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _Transfer.TxnID))
                            sColumns = sColumns & "TxnID"
                            sValues = sValues & ":TxnID"
                        End If
                        If _Transfer.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_Transfer.TimeCreated)))
                            sColumns = sColumns & ",TimeCreated"
                            sValues = sValues & ",:TimeCreated"
                        End If
                        If _Transfer.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_Transfer.TimeModified)))
                            sColumns = sColumns & ",TimeModified"
                            sValues = sValues & ",:TimeModified"
                        End If
                        If _Transfer.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _Transfer.EditSequence))
                            sColumns = sColumns & ",EditSequence"
                            sValues = sValues & ",:EditSequence"
                        End If
                        If _Transfer.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", _Transfer.TxnNumber))
                            sColumns = sColumns & ",TxnNumber"
                            sValues = sValues & ",:TxnNumber"
                        End If
                        If _Transfer.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(_Transfer.TxnDate)))
                            sColumns = sColumns & ",TxnDate"
                            sValues = sValues & ",:TxnDate"
                        End If
                        If _Transfer.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferFromAccountRef_ListID", _Transfer.TransferFromAccountRef_ListID))
                            sColumns = sColumns & ",TransferFromAccountRef_ListID"
                            sValues = sValues & ",:TransferFromAccountRef_ListID"
                        End If
                        If _Transfer.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferFromAccountRef_FullName", _Transfer.TransferFromAccountRef_FullName))
                            sColumns = sColumns & ",TransferFromAccountRef_FullName"
                            sValues = sValues & ",:TransferFromAccountRef_FullName"
                        End If
                        If _Transfer.FromAccountBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FromAccountBalance", Convert.ToDecimal(_Transfer.FromAccountBalance)))
                            sColumns = sColumns & ",FromAccountBalance"
                            sValues = sValues & ",:FromAccountBalance"
                        End If
                        If _Transfer.TransferToAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferToAccountRef_ListID", _Transfer.TransferToAccountRef_ListID))
                            sColumns = sColumns & ",TransferToAccountRef_ListID"
                            sValues = sValues & ",:TransferToAccountRef_ListID"
                        End If
                        If _Transfer.TransferToAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TransferToAccountRef_FullName", _Transfer.TransferToAccountRef_FullName))
                            sColumns = sColumns & ",TransferToAccountRef_FullName"
                            sValues = sValues & ",:TransferToAccountRef_FullName"
                        End If
                        If _Transfer.ToAccountBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ToAccountBalance", Convert.ToDecimal(_Transfer.ToAccountBalance)))
                            sColumns = sColumns & ",ToAccountBalance"
                            sValues = sValues & ",:ToAccountBalance"
                        End If
                        If _Transfer.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", _Transfer.ClassRef_ListID))
                            sColumns = sColumns & ",ClassRef_ListID"
                            sValues = sValues & ",:ClassRef_ListID"
                        End If
                        If _Transfer.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", _Transfer.ClassRef_FullName))
                            sColumns = sColumns & ",ClassRef_FullName"
                            sValues = sValues & ",:ClassRef_FullName"
                        End If
                        If _Transfer.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(_Transfer.Amount)))
                            sColumns = sColumns & ",Amount"
                            sValues = sValues & ",:Amount"
                        End If
                        If _Transfer.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", _Transfer.Memo))
                            sColumns = sColumns & ",Memo"
                            sValues = sValues & ",:Memo"
                        End If
                        If _Transfer.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _Transfer.UserData))
                            sColumns = sColumns & ",UserData"
                            sValues = sValues & ",:UserData"
                        End If

                        sCommand = sCommand & sColumns & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sCommand

                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1

                End If

                ' The same cumulative progress report as the other writers.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _Transfer.TxnID & ". " & sCommand & " " & ex.Message)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Parses a QuickBooks reply into Transfer objects and appends them to the given list. The list
    ''' is not cleared first. It reads the passed response, or gResponse when none is given, and
    ''' chooses the response element from the two flags.
    ''' </summary>
    Private Sub WalkTransferQueryRs(_transferList As List(Of Transfer), Optional _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try

            If gCancel Then Return

            Dim oXmlDoc As New XmlDocument
            ' The explicit response is used by the threaded producer and by the add, modify and
            ' refresh paths. The plain populate and refresh calls pass nothing and fall back to
            ' gResponse.
            If _Response <> "" Then
                oXmlDoc.LoadXml(_Response)
            Else
                oXmlDoc.LoadXml(gResponse)
            End If
            Dim oNodeList As XmlNodeList
            ' _AddRs takes precedence over _ModRs. With neither flag set, a query response is
            ' expected.
            If _AddRs Then
                oNodeList = oXmlDoc.GetElementsByTagName("TransferAddRs")
            ElseIf _ModRs Then
                oNodeList = oXmlDoc.GetElementsByTagName("TransferModRs")
            Else
                oNodeList = oXmlDoc.GetElementsByTagName("TransferQueryRs")
            End If
            ' A reply without the expected element adds nothing and raises no error.
            If oNodeList.Count > 0 Then
                ' gResponseNode is set to the first matching element and is left in that global
                ' for use after this call.
                gResponseNode = oNodeList.Item(0)
                ' The status check reads gStatusCode from the last attribute call, not from this
                ' document. A negative code skips the walk.
                If Not (Convert.ToInt32(gStatusCode) < 0) Then
                    ' A path that starts with // searches from the document root, so every
                    ' TransferRet in the loaded document is walked, not only those under
                    ' gResponseNode.
                    Dim TransferRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//TransferRet")
                    For i As Integer = 0 To TransferRetNodeList.Count - 1
                        ' A cancel stops the walk part-way. The records already added stay in the
                        ' list.
                        If gCancel Then Return
                        Dim TransferRetNode As XmlNode = TransferRetNodeList.Item(i)
                        WalkTransferRet(TransferRetNode, _transferList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Transfer Table." & ex.Message)
            NewError(TableNameQB, "WalkTransferQueryRs", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Builds one Transfer from a TransferRet node and appends it. Each child element is optional,
    ''' and a missing one leaves that property unset. The nested account and class references are
    ''' read only when their parent element exists.
    ''' </summary>
    Private Sub WalkTransferRet(ByVal TransferRet As XmlNode, _transferList As List(Of Transfer))

        Try

            If gCancel Then Return
            ' A Nothing node adds no record.
            If TransferRet Is Nothing Then Return

            Dim tempTransfer As New Transfer

            With tempTransfer
                If TransferRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = TransferRet.SelectSingleNode("./TxnID").InnerText
                ' The three date fields pass through DateTimeFromQBToDB here. The writers later read them
                ' with Convert.ToDateTime.
                If TransferRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(TransferRet.SelectSingleNode("./TimeCreated").InnerText)
                If TransferRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(TransferRet.SelectSingleNode("./TimeModified").InnerText)
                If TransferRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = TransferRet.SelectSingleNode("./EditSequence").InnerText
                If TransferRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = TransferRet.SelectSingleNode("./TxnNumber").InnerText
                If TransferRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(TransferRet.SelectSingleNode("./TxnDate").InnerText)
                ' ListID and FullName are each read only when present, so a reference with only
                ' one of them fills only that property.
                If TransferRet.SelectSingleNode("./TransferFromAccountRef") IsNot Nothing Then

                    If TransferRet.SelectSingleNode("./TransferFromAccountRef/ListID") IsNot Nothing Then .TransferFromAccountRef_ListID = TransferRet.SelectSingleNode("./TransferFromAccountRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./TransferFromAccountRef/FullName") IsNot Nothing Then .TransferFromAccountRef_FullName = TransferRet.SelectSingleNode("./TransferFromAccountRef/FullName").InnerText
                End If
                ' Balances and the amount are kept as text here. The writers convert them with
                ' Convert.ToDecimal, and a value that fails to convert fails that record's write.
                If TransferRet.SelectSingleNode("./FromAccountBalance") IsNot Nothing Then .FromAccountBalance = TransferRet.SelectSingleNode("./FromAccountBalance").InnerText
                If TransferRet.SelectSingleNode("./TransferToAccountRef") IsNot Nothing Then

                    If TransferRet.SelectSingleNode("./TransferToAccountRef/ListID") IsNot Nothing Then .TransferToAccountRef_ListID = TransferRet.SelectSingleNode("./TransferToAccountRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./TransferToAccountRef/FullName") IsNot Nothing Then .TransferToAccountRef_FullName = TransferRet.SelectSingleNode("./TransferToAccountRef/FullName").InnerText
                End If
                If TransferRet.SelectSingleNode("./ToAccountBalance") IsNot Nothing Then .ToAccountBalance = TransferRet.SelectSingleNode("./ToAccountBalance").InnerText
                If TransferRet.SelectSingleNode("./ClassRef") IsNot Nothing Then

                    If TransferRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = TransferRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = TransferRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If TransferRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = TransferRet.SelectSingleNode("./Amount").InnerText
                ' UserData is never read from QuickBooks here. Callers that need it copy it in
                ' from the database row after parsing.
                If TransferRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = TransferRet.SelectSingleNode("./Memo").InnerText

            End With

            ' The record is added only when every field read succeeded. An exception skips this
            ' node, and the caller's loop goes on to the next one.
            _transferList.Add(tempTransfer)
        Catch ex As Exception
            ' Logs the failure and records it through NewError. The Transfer built so far is
            ' discarded.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop")
            NewError(TableNameQB, "WalkTransferRet", ex.Message)
        End Try
    End Sub


End Class
