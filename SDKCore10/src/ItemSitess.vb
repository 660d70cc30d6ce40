Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Imports SDKCore10.Module_SDKCore

Public Class ItemSitess
    ''' <summary>
    ''' Carries a short progress text such as "Querying QuickBooks" or "Sending records to
    ''' database". It is raised before each stage, so a listener can show which step the run has
    ''' reached. The writers raise it once per record, and once more per record in their items pass.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Raised once per record a writer handles, with gRecordSent just after its increment and
    ''' whatever gtotalRecord holds at that moment. In the block paths gtotalRecord is replaced by
    ''' the iterator total after the first block, so the second number can change between blocks.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a check finds gCancel set, and also when no database connection can be
    ''' opened. The fetch thread and the two XML walkers leave on gCancel without raising it, so a
    ''' cancel seen there is reported by the writing thread's next check.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Public working list of parsed records. Each run replaces it with a new list before fetching,
    ''' and the block paths replace it again per block. After PopulateBlock it holds the last block
    ''' written. After the threaded path it holds a fresh empty list, because the list is reset
    ''' after every block is sent.
    ''' </summary>
    Public itemSitesList As List(Of SDKCore10.ItemSites) = New List(Of SDKCore10.ItemSites)

    ''' <summary>
    ''' TableNameQB names the entity in QuickBooks requests, traces and error records, and
    ''' TableNameDB names the database table for CreateTable, DeleteRecordFromDB and the items rows.
    ''' The writer SQL spells "itemsites" as a literal rather than using TableNameDB, so a rename
    ''' has to change both the constant and every literal.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSites"
    Public Const TableNameDB As String = "itemsites"
    ''' <summary>
    ''' Not read anywhere in this class; every request call passes
    ''' Enumerations.qbTableName.ItemSites directly.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ItemSites
    ''' <summary>
    ''' None of InsertAllows, UpdateAllows, DeleteAllows or FullPopulate is read inside this class.
    ''' The class only reads from QuickBooks and writes to the database; it never sends inserts,
    ''' updates or deletes back to QuickBooks.
    ''' </summary>
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Running total of the record counts QuickBooks reported per block in the two block paths;
    ''' each path resets it to 0 at its start. In the threaded path only the fetch thread changes
    ''' it, and its loop stops once it reaches gtotalRecord.
    ''' </summary>
    Dim mRecordCount As Integer = 0
    ''' <summary>
    ''' Holds raw response XML inside the fetch thread. Each response is enqueued straight after its
    ''' request, peeked for the trace and dequeued for parsing, so the text is captured before the
    ''' next request can overwrite gResponse.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the fetch thread, which enqueues one parsed list per block, and the writing
    ''' thread, which dequeues them. Both sides lock on the queue object itself around Enqueue and
    ''' Dequeue; it is replaced with a new queue before the fetch thread starts.
    ''' </summary>
    Private mItemSitesParsedQueue As New Queue(Of List(Of SDKCore10.ItemSites))

#Region "Populate"

    ''' <summary>
    ''' Returns True when records were written, when the count is zero with the "not found" message,
    ''' and when it ends on any other status with only a warning. Returns False on cancel, an empty
    ''' response, status "-1", no database connection or an exception. For large tables it returns
    ''' whatever the chosen block method returns.
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating ItemSites Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemSites Table.")
            ' Restarts the per-record numbering that the writers report through RecordEvent, so
            ' the first record of this table is reported as 1.
            gRecordSent = 0

            ' A fresh list, so records parsed in an earlier run of this object are not written a
            ' second time.
            itemSitesList = New List(Of SDKCore10.ItemSites)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count query runs before any data request, and gRetCount is read straight after
            ' it. When gRetCount is "0" the whole data branch is skipped and the method ends in
            ' the message checks at the bottom, so an empty table gives a warning and True without
            ' ever asking for records.
            GetRecordCount(TableNameQB, Enumerations.qbTableName.ItemSites)
            If gRetCount <> "0" Then

                'Check the total records returned from the count query.
                If Int32.TryParse(gRetCount, gtotalRecord) = True Then
                    ' Example with AmountRecordsPerQuery at 1000: a count of 2500 goes to a block
                    ' path, while a count of exactly 1000 stays here and is fetched with one
                    ' request. If gRetCount is not a number, TryParse leaves gtotalRecord at 0 and
                    ' the single-request path below runs.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading picks between the threaded and the sequential
                        ' block load. Both branches return at once, so none of the single-request
                        ' code below runs for a large table.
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

                ' One request for the whole table. Everything after it reads the result from
                ' gResponse, gStatusCode and gStatusMessage rather than from a return value.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.ItemSites)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response is logged with gStatusMessage and ends the run with False
                ' before the table is created, cleared or opened.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Must run before the status tests below, which read gStatusCode and
                ' gStatusMessage after this call. A status other than "-1" or "0" falls through to
                ' the message checks at the bottom, which return True.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                    Return False

                ElseIf gStatusCode = "0" Then
                    ' The trace is saved before parsing, so the response is on record even if
                    ' parsing fails.
                    TracePopulateSave(TableNameQB, "")

                    ' Called without a response argument, so the walker parses gResponse as this
                    ' method's request left it.
                    WalkItemSitesQueryRs(itemSitesList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' When tables are built from scratch, creation runs first and the delete below
                    ' still runs, so the table is cleared either way. The block paths call one or
                    ' the other, not both.
                    If gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    End If

                    ' Clearing the table first means the COUNT check in each writer finds no row,
                    ' and every record takes the INSERT branch.
                    DeleteRecordFromDB(TableNameDB, True)

                    ' The connection is opened only after the table has been cleared; if it fails,
                    ' the method reports cancel and returns False with the table already emptied.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total shown by RecordEvent becomes the number of records actually
                    ' parsed, not the count query's figure. Example: a count of 800 with 799
                    ' records parsed gives totals of 799.
                    gtotalRecord = itemSitesList.Count
                    gRecordSent = 0

                    ' Collects each distinct item ListID, from both the assembly reference and the
                    ' inventory reference, into gTxnLineItemIDKEY. The Contains checks stop
                    ' duplicates. An absent reference holds "", so the empty string can be added
                    ' once as well.
                    For Each sitem As SDKCore10.ItemSites In itemSitesList
                        If gTxnLineItemIDKEY.Contains(sitem.ItemInvAssemblyRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(sitem.ItemInvAssemblyRef_ListID)
                        End If
                        If gTxnLineItemIDKEY.Contains(sitem.ItemInventoryRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(sitem.ItemInventoryRef_ListID)
                        End If
                    Next

                    ' SendResponseToDatabase catches its own exceptions and the writers catch per
                    ' record, so True is returned here even when some or all rows failed to write;
                    ' failures show only in the log and NewError.
                    SendResponseToDatabase(itemSitesList)
                    Return True
                End If
            End If

            ' An exact text match on the status message. This message is treated as an empty table
            ' and logged as a warning; the run still counts as a success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSites is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            ' Any other outcome is logged as a warning and still returns True, so a caller working
            ' through many tables carries on.
            glog.LogEntry(gWarning, "Could not populate ItemSites Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            ' An exception anywhere above lands here. It is logged, recorded through NewError and
            ' returns False, whatever was already written to the database.
            glog.LogEntry(gError, "Error Populating ItemSites  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try

    End Function

#End Region

#Region "PopulateBlockMultiThreat"

    ''' <summary>
    ''' Block load with a producer thread. GetRecordsFromQb fetches and parses blocks into
    ''' mItemSitesParsedQueue while this thread writes them in arrival order. The count query gives
    ''' the number of blocks to wait for; blocks the fetch thread sends beyond it are written too.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim MethodError As String = ""
        ' Starts from the count-query total and drops by AmountRecordsPerQuery per block taken, as
        ' the example below shows. It only keeps the write loop going; the fetch thread's own stop
        ' rule uses mRecordCount and gtotalRecord.
        Dim tempRecordCount As Integer = gtotalRecord
        Try
            ' The queues, counter and list are renewed before the fetch thread starts, so no block
            ' or response from an earlier run can be picked up.
            mResponseQueue = New Queue(Of String)
            mItemSitesParsedQueue = New Queue(Of List(Of SDKCore10.ItemSites))
            mRecordCount = 0
            itemSitesList = New List(Of SDKCore10.ItemSites)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is created or cleared before the fetch thread starts and before the
            ' connection opens. Unlike Populate's single path, only one of the two calls runs.
            If gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' From here two threads run. The fetch thread writes gtotalRecord, mRecordCount,
            ' gResponse and gRetCount, while this thread dequeues blocks and writes them. A new
            ' Thread is a foreground thread by default, so it keeps the process alive until it
            ' ends.
            Dim dataThread As New Threading.Thread(AddressOf GetRecordsFromQb)
            dataThread.Start()

            ' The connection is opened after the fetch thread has started, so connecting and the
            ' first request overlap.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' One pass per block: wait until a block is queued, take it, collect its item IDs and
            ' write it.
            Do
                'wait till we have items parsed.
                Do
                    If gCancel = True Then
                        ' Aborting makes the fetch thread's catch block see the abort, and it
                        ' leaves without logging an error.
                        dataThread.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Once the fetch thread has ended and its last block is taken, the load ends.
                    If Not dataThread.IsAlive AndAlso mItemSitesParsedQueue.Count = 0 Then Return True
                Loop While mItemSitesParsedQueue.Count = 0

                ' Raised once per block, before the cancel check and the dequeue.
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    dataThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Each dequeued list counts as one full block, whatever its real size. Example:
                ' 2500 records at 1000 per query gives 2500, 1500, 500, then -500, so three
                ' blocks are written. Blocks the iterator sends beyond this count are written
                ' too before the load ends.
                tempRecordCount -= gTask.AmountRecordsPerQuery
                ' Blocks leave the queue in the order the fetch thread added them, which is the
                ' iterator's order, so blocks are written in fetch order.
                SyncLock mItemSitesParsedQueue
                    itemSitesList = mItemSitesParsedQueue.Dequeue
                End SyncLock
                ' The same distinct item-ID collection as in Populate, repeated per block, so the
                ' Contains checks also stop duplicates across blocks.
                For Each sitem As SDKCore10.ItemSites In itemSitesList
                    If gTxnLineItemIDKEY.Contains(sitem.ItemInvAssemblyRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(sitem.ItemInvAssemblyRef_ListID)
                    End If
                    If gTxnLineItemIDKEY.Contains(sitem.ItemInventoryRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(sitem.ItemInventoryRef_ListID)
                    End If
                Next
                ' gRecordSent is not reset here. Populate set it to 0 before handing over, so the
                ' numbering in RecordEvent keeps rising across all blocks of the run.
                SendResponseToDatabase(itemSitesList)
                ' Replaces the reference only; the dequeued list itself is left as it is, and the
                ' next pass assigns the next dequeued list.
                itemSitesList = New List(Of SDKCore10.ItemSites)

            Loop While tempRecordCount > 0 OrElse dataThread.IsAlive OrElse mItemSitesParsedQueue.Count > 0

            ' Reached once no block budget is left, the fetch thread has ended and the queue is
            ' empty. Example: after the third block of 2500 records tempRecordCount is -500, so
            ' the loop ends as soon as the thread has finished and nothing is queued.
            Return True

        Catch ex As Exception
            ' Logs and records the exception and saves a trace of it, then returns False to
            ' Populate.
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSites  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on its own thread as the producer for PopulateBlockMultiThreat. It returns nothing:
    ''' results leave only through mItemSitesParsedQueue and the shared fields, and errors are
    ''' logged here and end the thread.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        ' Each block gets its own list, and a new one is created before each parse. This keeps a
        ' list already handed to the writing thread from being filled again.
        Dim ItemSitesParsed As New List(Of SDKCore10.ItemSites)
        Try
            ' The first call passes True and an empty iterator ID; the loop below passes False and
            ' gIteratorID instead.
            GetRecordAndDataStart(TableNameQB,
                                  Enumerations.qbTableName.ItemSites,
                                  True,
                                  "")
            ' gResponse is captured straight after the request, before anything else can issue
            ' another request.
            mResponseQueue.Enqueue(gResponse)

            ' The iterator total is this block's count plus what remains. Example: 1000 returned
            ' with 1500 remaining gives a gtotalRecord of 2500. Integer.Parse throws on
            ' non-numeric text, which lands in the catch below.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            ' The first block starts the running count, so with the example above the loop begins
            ' at 1000 of 2500.
            mRecordCount = Integer.Parse(gRetCount)

            ' Peek saves the response to the trace without removing it; the Dequeue on the next
            ' line then hands the same text to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkItemSitesQueryRs(ItemSitesParsed, mResponseQueue.Dequeue)

            ' The lock matches the one the writing thread holds around Dequeue.
            SyncLock mItemSitesParsedQueue
                mItemSitesParsedQueue.Enqueue(ItemSitesParsed)
            End SyncLock
            ItemSitesParsed = New List(Of SDKCore10.ItemSites)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' On cancel the thread just ends; the writing thread sees gCancel on its own check and
            ' raises CancelEvent.
            If gCancel = True Then Exit Sub

            ' Runs while fewer records have been received than the iterator's total. A block that
            ' reports zero records ends the loop.
            While mRecordCount < gtotalRecord
                If gCancel = True Then Exit Sub

                ' Throttles requests in 100 ms steps while more than ten raw responses are queued.
                While mResponseQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                ' Continues the iterator started above by passing False and the gIteratorID
                ' global.
                GetRecordAndDataStart(TableNameQB,
                                      Enumerations.qbTableName.ItemSites,
                                      False,
                                      gIteratorID)

                mResponseQueue.Enqueue(gResponse)

                ItemSitesParsed = New List(Of SDKCore10.ItemSites)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkItemSitesQueryRs(ItemSitesParsed, mResponseQueue.Dequeue)
                SyncLock mItemSitesParsedQueue
                    mItemSitesParsedQueue.Enqueue(ItemSitesParsed)
                End SyncLock
                ' Counted after the block is queued. Example: 1000, then 2000, then 2500 stops the
                ' loop after the third continuation block. A block reporting zero records exits
                ' even if the total has not been reached.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While

        Catch ex As Exception
            ' An abort from the writing thread, or any error while gCancel is set, ends the thread
            ' quietly. Every other error is logged and recorded through NewError, and then the
            ' thread ends. The writing thread then stops once the queue is empty.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSites  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' The sequential block load. It fetches and parses the first block, prepares the table, opens
    ''' the connection and writes, then fetches, parses and writes each further block in turn. It
    ''' returns True when the loop ends and False on cancel, on a failed connection or on an
    ''' exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Resets the numbering and the running count, so RecordEvent and the loop both start
            ' from zero for this table.
            gRecordSent = 0
            mRecordCount = 0
            itemSitesList = New List(Of SDKCore10.ItemSites)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts the iterator: True with an empty iterator ID. The result is read from
            ' gResponse, gRetCount, gIteratorRemainingCount and gIteratorID afterwards.
            GetRecordAndDataStart(TableNameQB,
                                  Enumerations.qbTableName.ItemSites,
                                  True,
                                  "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The response is passed explicitly, so the parse uses the text of this request.
            WalkItemSitesQueryRs(itemSitesList, gResponse)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is created or cleared only after the first block has been fetched and
            ' parsed, and before the connection opens. The first block is therefore written into
            ' an empty or new table.
            If gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemSites Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The first block is written before gtotalRecord is set from the iterator, so its
            ' RecordEvent totals still carry the value Populate left, usually the count-query
            ' figure.
            SendResponseToDatabase(itemSitesList)

            ' Iterator total from the first response. Example: 1000 returned plus 1500 remaining
            ' gives 2500, which bounds the loop below.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count as text after each block, rather than the
            ' response.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' With 2500 total at 1000 per request, the loop runs twice: 1000 to 2000, then 2000 to
            ' 2500.
            While mRecordCount < gtotalRecord
                ' Each pass starts an empty list, so only the new block is parsed and written.
                itemSitesList = New List(Of SDKCore10.ItemSites)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continues the iterator with False and gIteratorID; any cancel seen after this
                ' call returns False with earlier blocks already written.
                GetRecordAndDataStart(TableNameQB,
                                      Enumerations.qbTableName.ItemSites,
                                      False,
                                      gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before parsing, so a block whose parsing fails still moves the loop
                ' towards its end. An empty block ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                ' Parses this block's response text into the empty list made at the top of the
                ' pass.
                WalkItemSitesQueryRs(itemSitesList, gResponse)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Writes only this block; gRecordSent keeps counting from the earlier blocks.
                SendResponseToDatabase(itemSitesList)

                ' Saves the running count after the block has been written.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemSites  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try

    End Function

#End Region

#Region "Refresh and Delete"

    ''' <summary>
    ''' Fetches the records QuickBooks returns for a refresh request and writes them over the
    ''' existing table without creating or clearing it. It returns True only when the status is "0"
    ''' and the records were handed to the writers; every other outcome, including "no changes",
    ''' returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Refreshing ItemSites Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemSites Table.")

            ' Restarts RecordEvent numbering for this refresh.
            gRecordSent = 0

            itemSitesList = New List(Of SDKCore10.ItemSites)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Uses the refresh request helper instead of SendRequestToQB; everything after it
            ' reads the same globals as Populate does.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.ItemSites)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response is logged as an error and returns False without touching the
            ' database.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Must run before the status tests below, as in Populate.
            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemSites: " & gStatusMessage, gMyName, False)
                Return False

            ElseIf gStatusCode = "0" Then
                ' Saves a refresh trace instead of a populate trace, before parsing.
                TraceRefreshSave(TableNameQB)

                WalkItemSitesQueryRs(itemSitesList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total in RecordEvent becomes the parsed count, as in Populate.
                gtotalRecord = itemSitesList.Count
                gRecordSent = 0
                ' No create and no delete happen here. Rows whose ListID exists are updated, new
                ' ListIDs are inserted, and rows absent from the response stay in the table
                ' unchanged.
                SendResponseToDatabase(itemSitesList)
                Return True
            End If

            ' These two messages are read as "nothing changed since the last run". They are logged
            ' as information, not errors, yet the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or
                gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "ItemSites table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            ' A message carrying the table prefix is also logged only as information and returns
            ' False.
            If gStatusMessage = "ItemSites table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' Every other status message is logged as an error.
            glog.LogEntry(gError, "Error Refreshing ItemSites table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            ' Exceptions are logged, recorded through NewError and return False.
            glog.LogEntry(gError, "Error Refreshing ItemSites table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Picks the writer by gDatabaseSchema.DbType. There is no Case Else, so any other database
    ''' type writes nothing. An exception a writer lets out is logged here and not rethrown, so
    ''' callers cannot tell that writing failed.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _itemSitesList As List(Of SDKCore10.ItemSites))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemSitesList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_itemSitesList)
                ' Azure uses the same SqlClient writer.
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemSitesList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemSitesList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemSitesList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSites Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub

#Region "Populate Database"

    ''' <summary>
    ''' Two passes over the same list on the shared oConnAccess connection. The first updates or
    ''' inserts each itemsites row; the second replaces each record's row in the items table. Every
    ''' record has its own Try, so a bad record is logged and skipped while the rest continue.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _itemSitesList As List(Of SDKCore10.ItemSites))

        Dim accessString As String = ""
        Dim accessUpdateString As String = ""
        Dim accessStringField As String = ""
        Dim accessStringValue As String = ""
        ' Declared as Object because ExecuteScalar returns Object. Comparing it with 0 relies on
        ' late binding, which needs Option Strict Off.
        Dim accessRecordCount As Object = 0

        For Each sitem As SDKCore10.ItemSites In _itemSitesList

            Try
                ' A cancel leaves the whole Sub, so the items pass below never runs for this list.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If       'Should we continue????

                ' Incremented before RecordEvent, so the first record is reported as 1 when the
                ' caller has reset gRecordSent to 0.
                gRecordSent += 1

                accessUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Get record count.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Or gRefreshDatabase = True Then
                    accessString = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(accessString, oConnAccess)
                    ' ListID always holds a string, since it starts as "" and is only set from XML
                    ' text, so the If fallback only matters if a caller sets it to Nothing.
                    commandAccess.Parameters.AddWithValue("@ListID", If(sitem.ListID, ""))
                    accessRecordCount = commandAccess.ExecuteScalar()
                End If

                ' A count above zero means a row with this ListID exists and is updated; a count
                ' of 0 leads to an insert.
                If accessRecordCount > 0 Then

                    'UPDATE
                    accessUpdateString = "UPDATE itemsites Set "

                    ' A new command per statement, and parameters are cleared, so nothing from the
                    ' COUNT query is bound into the UPDATE.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' Only TimeCreated is appended without a leading comma; without it the
                        ' leading comma is removed before the WHERE is added. Empty fields are left
                        ' out of the statement, so those columns keep their current values in the
                        ' row.
                        If sitem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the stored text with the current culture.
                            ' Text it cannot parse throws, and the catch below logs and skips the
                            ' whole record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            accessUpdateString &= "TimeCreated=@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            accessUpdateString &= ",TimeModified=@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            accessUpdateString &= ",EditSequence=@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            accessUpdateString &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            accessUpdateString &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            accessUpdateString &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            accessUpdateString &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            accessUpdateString &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            accessUpdateString &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            accessUpdateString &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            accessUpdateString &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            ' Quantities are stored as text and converted to Decimal only here. A
                            ' value such as "12.5" becomes 12.5, while text that does not parse
                            ' throws and skips the record.
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            accessUpdateString &= ",ReorderLevel=@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            accessUpdateString &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            accessUpdateString &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            accessUpdateString &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            accessUpdateString &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            accessUpdateString &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            accessUpdateString &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            accessUpdateString &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            ' WalkItemSitesRet never sets UserData, so in this class's flow it
                            ' stays empty and this column is left untouched.
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            accessUpdateString &= ",UserData=@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' Date.Parse is applied to both times, including when either is empty.
                            ' An empty or unparsable time throws here, and the catch skips the
                            ' record.
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                accessUpdateString &= ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                accessUpdateString &= ",LSData=@LSData"
                            End If
                        End If

                        ' Example: with TimeCreated empty and only QuantityOnHand set, "UPDATE
                        ' itemsites Set ,QuantityOnHand=@QuantityOnHand" becomes "UPDATE itemsites
                        ' Set QuantityOnHand=@QuantityOnHand".
                        accessUpdateString = accessUpdateString.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")
                        ' OleDb binds parameters in the order they were added, not by name. ListID
                        ' is added last because its marker is the last one in the text, after
                        ' every SET entry.
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            accessUpdateString &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = accessUpdateString
                    End With

                    ' gRowsUpdated is only counted once ExecuteNonQuery returns; a failing
                    ' statement goes to the catch without counting.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsUpdated += 1

                Else

                    ' Both lists are cleared per record, so columns from the previous insert are
                    ' not carried over.
                    accessStringField = ""
                    accessStringValue = ""

                    'INSERT
                    accessUpdateString = "INSERT INTO itemsites ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only column added without a leading comma, so it must stay
                        ' first in both lists for the statement to begin correctly.
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            accessStringField &= "ListID"
                            accessStringValue &= "@ListID"
                        End If

                        If sitem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            accessStringField &= ",TimeCreated"
                            accessStringValue &= ",@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            accessStringField &= ",TimeModified"
                            accessStringValue &= ",@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            accessStringField &= ",EditSequence"
                            accessStringValue &= ",@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            accessStringField &= ",ItemInvAssemblyRef_ListID"
                            accessStringValue &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            accessStringField &= ",ItemInvAssemblyRef_FullName"
                            accessStringValue &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            accessStringField &= ",ItemInventoryRef_ListID"
                            accessStringValue &= ",@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            accessStringField &= ",ItemInventoryRef_FullName"
                            accessStringValue &= ",@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            accessStringField &= ",InvSiteRef_ListID"
                            accessStringValue &= ",@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            accessStringField &= ",InvSiteRef_FullName"
                            accessStringValue &= ",@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            accessStringField &= ",InvSiteLocRef_ListID"
                            accessStringValue &= ",@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            accessStringField &= ",InvSiteLocRef_FullName"
                            accessStringValue &= ",@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            accessStringField &= ",ReorderLevel"
                            accessStringValue &= ",@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            accessStringField &= ",QuantityOnHand"
                            accessStringValue &= ",@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            accessStringField &= ",QuantityOnPurchaseOrders"
                            accessStringValue &= ",@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            accessStringField &= ",QuantityOnSalesOrders"
                            accessStringValue &= ",@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            accessStringField &= ",QuantityToBeBuiltByPendingBuildTxns"
                            accessStringValue &= ",@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            accessStringField &= ",QuantityRequiredByPendingBuildTxns"
                            accessStringValue &= ",@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            accessStringField &= ",QuantityOnPendingTransfers"
                            accessStringValue &= ",@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            accessStringField &= ",AssemblyBuildPoint"
                            accessStringValue &= ",@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            accessStringField &= ",UserData"
                            accessStringValue &= ",@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                accessStringField &= ",LSData"
                                accessStringValue &= ",@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                accessStringField &= ",LSData"
                                accessStringValue &= ",@LSData"
                            End If
                        End If

                        ' Example: a record with ListID, TimeCreated and QuantityOnHand gives
                        ' "INSERT INTO itemsites ( ListID,TimeCreated,QuantityOnHand ) VALUES (
                        ' @ListID,@TimeCreated,@QuantityOnHand )". Parameters were added in the
                        ' same order, as OleDb's positional binding needs.
                        accessUpdateString &= accessStringField & " ) VALUES ( " & accessStringValue & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = accessUpdateString
                    End With

                    ' gRowsAdded is counted only after a successful insert.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & sitem.ListID & ". " & accessUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try

        Next

        ' Runs only after every record has been through the itemsites pass, and it checks for
        ' cancel again per record.
        For Each sitem As SDKCore10.ItemSites In _itemSitesList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Delete existing database entry
                DeleteListRecordFromDB("items", sitem.ListID, False)

                ' DeleteListRecordFromDB has just been called with this record's ListID, before
                ' the insert below.
                accessStringField = ""
                accessStringValue = ""

                'INSERT
                accessUpdateString = "INSERT INTO items ( "

                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()

                    If sitem.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", sitem.ListID)
                        accessStringField &= "ListID"
                        accessStringValue &= "@ListID"
                    End If

                    ' Every items row written here carries TableNameDB, pairing the ListID with
                    ' the table that holds its data.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    accessStringField &= ",TableName"
                    accessStringValue &= ",@TableName"

                    ' Gives "INSERT INTO items ( ListID,TableName ) VALUES ( @ListID,@TableName )"
                    ' when ListID is set.
                    accessUpdateString &= accessStringField & " ) VALUES ( " & accessStringValue & " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = accessUpdateString
                End With

                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & sitem.ListID & ". " & accessUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same two-pass structure as AccessPopulate, on oConnSQL with SqlCommand; Azure also comes
    ''' here. SqlClient binds parameters by name, so the order of AddWithValue calls does not matter
    ''' here as it does for OleDb.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _itemSitesList As List(Of SDKCore10.ItemSites))

        Dim sqlString As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLStringField As String = ""
        Dim SQLStringValue As String = ""
        Dim SQLRecordCount As Object = 0

        For Each sitem As SDKCore10.ItemSites In _itemSitesList

            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If       'Should we continue????

                gRecordSent += 1

                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Get record count.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Or gRefreshDatabase = True Then
                    sqlString = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sqlString, oConnSQL)
                    ' With AddWithValue the parameter type is inferred from the .NET value, so
                    ' strings, DateTime and Decimal values are sent with matching SQL types.
                    commandSQL.Parameters.AddWithValue("@ListID", If(sitem.ListID, ""))
                    SQLRecordCount = commandSQL.ExecuteScalar()
                End If

                ' A count above zero updates the row with this ListID; otherwise the record is
                ' inserted.
                If SQLRecordCount > 0 Then

                    'UPDATE
                    SQLUpdateString = "UPDATE itemsites Set "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET entry without a leading comma; without it the
                        ' leading comma is removed before the WHERE is added. Empty fields are not
                        ' written and keep their stored values.
                        If sitem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            SQLUpdateString &= "TimeCreated=@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            SQLUpdateString &= ",TimeModified=@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            SQLUpdateString &= ",EditSequence=@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            SQLUpdateString &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            SQLUpdateString &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            SQLUpdateString &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            SQLUpdateString &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            SQLUpdateString &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            SQLUpdateString &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            SQLUpdateString &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            SQLUpdateString &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            SQLUpdateString &= ",ReorderLevel=@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            SQLUpdateString &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            SQLUpdateString &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            SQLUpdateString &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            SQLUpdateString &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            SQLUpdateString &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            SQLUpdateString &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            SQLUpdateString &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            SQLUpdateString &= ",UserData=@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLUpdateString &= ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLUpdateString &= ",LSData=@LSData"
                            End If
                        End If

                        ' Example: TimeCreated empty with EditSequence set gives "UPDATE itemsites
                        ' Set ,EditSequence=@EditSequence", which becomes "UPDATE itemsites Set
                        ' EditSequence=@EditSequence".
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")
                        ' The WHERE clause is added only when ListID is set, matching the row the
                        ' COUNT query found.
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            SQLUpdateString &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated += 1

                Else

                    SQLStringField = ""
                    SQLStringValue = ""

                    'INSERT
                    SQLUpdateString = "INSERT INTO itemsites ( "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' As in the Access insert, ListID is the only column without a leading
                        ' comma and must stay first.
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            SQLStringField &= "ListID"
                            SQLStringValue &= "@ListID"
                        End If

                        If sitem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            SQLStringField &= ",TimeCreated"
                            SQLStringValue &= ",@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            SQLStringField &= ",TimeModified"
                            SQLStringValue &= ",@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            SQLStringField &= ",EditSequence"
                            SQLStringValue &= ",@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            SQLStringField &= ",ItemInvAssemblyRef_ListID"
                            SQLStringValue &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            SQLStringField &= ",ItemInvAssemblyRef_FullName"
                            SQLStringValue &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            SQLStringField &= ",ItemInventoryRef_ListID"
                            SQLStringValue &= ",@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            SQLStringField &= ",ItemInventoryRef_FullName"
                            SQLStringValue &= ",@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            SQLStringField &= ",InvSiteRef_ListID"
                            SQLStringValue &= ",@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            SQLStringField &= ",InvSiteRef_FullName"
                            SQLStringValue &= ",@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            SQLStringField &= ",InvSiteLocRef_ListID"
                            SQLStringValue &= ",@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            SQLStringField &= ",InvSiteLocRef_FullName"
                            SQLStringValue &= ",@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            SQLStringField &= ",ReorderLevel"
                            SQLStringValue &= ",@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            SQLStringField &= ",QuantityOnHand"
                            SQLStringValue &= ",@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            SQLStringField &= ",QuantityOnPurchaseOrders"
                            SQLStringValue &= ",@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            SQLStringField &= ",QuantityOnSalesOrders"
                            SQLStringValue &= ",@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            SQLStringField &= ",QuantityToBeBuiltByPendingBuildTxns"
                            SQLStringValue &= ",@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            SQLStringField &= ",QuantityRequiredByPendingBuildTxns"
                            SQLStringValue &= ",@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            SQLStringField &= ",QuantityOnPendingTransfers"
                            SQLStringValue &= ",@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            SQLStringField &= ",AssemblyBuildPoint"
                            SQLStringValue &= ",@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            SQLStringField &= ",UserData"
                            SQLStringValue &= ",@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",@LSData"
                            End If
                        End If

                        ' The column and value lists are built in step, so each column lines up
                        ' with its @ marker.
                        SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try

        Next

        ' Items pass on oConnSQL, run after the whole itemsites pass, with one Try per record.
        For Each sitem As SDKCore10.ItemSites In _itemSitesList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Delete existing database entry
                DeleteListRecordFromDB("items", sitem.ListID, False)

                SQLStringField = ""
                SQLStringValue = ""

                'INSERT
                SQLUpdateString = "INSERT INTO items ( "

                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    If sitem.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", sitem.ListID)
                        SQLStringField &= "ListID"
                        SQLStringValue &= "@ListID"
                    End If

                    ' TableName is always added with a leading comma, after ListID.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLStringField &= ",TableName"
                    SQLStringValue &= ",@TableName"

                    SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With

                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same two passes again, on oConnMySQL with MySqlCommand; MySqlClient uses the @ markers
    ''' and binds by name.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _itemSitesList As List(Of SDKCore10.ItemSites))

        Dim sqlString As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLStringField As String = ""
        Dim SQLStringValue As String = ""
        Dim SQLRecordCount As Object = 0

        For Each sitem As SDKCore10.ItemSites In _itemSitesList

            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If       'Should we continue????

                gRecordSent += 1

                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Get record count.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Or gRefreshDatabase = True Then
                    sqlString = "SELECT COUNT(*) FROM itemsites WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(sitem.ListID, ""))
                    ' The COUNT result comes back as Object and is compared with 0 through late
                    ' binding, as in the other writers.
                    SQLRecordCount = commandMySQL.ExecuteScalar()
                End If

                If SQLRecordCount > 0 Then

                    'UPDATE
                    SQLUpdateString = "UPDATE itemsites Set "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET entry written without a leading comma; when
                        ' it is absent, the Replace below strips the comma that the next entry
                        ' brings.
                        If sitem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            SQLUpdateString &= "TimeCreated=@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            SQLUpdateString &= ",TimeModified=@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            SQLUpdateString &= ",EditSequence=@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            SQLUpdateString &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            SQLUpdateString &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            SQLUpdateString &= ",ItemInventoryRef_ListID=@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            SQLUpdateString &= ",ItemInventoryRef_FullName=@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            SQLUpdateString &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            SQLUpdateString &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            SQLUpdateString &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            SQLUpdateString &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            SQLUpdateString &= ",ReorderLevel=@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            SQLUpdateString &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            SQLUpdateString &= ",QuantityOnPurchaseOrders=@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            SQLUpdateString &= ",QuantityOnSalesOrders=@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            SQLUpdateString &= ",QuantityToBeBuiltByPendingBuildTxns=@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            SQLUpdateString &= ",QuantityRequiredByPendingBuildTxns=@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            SQLUpdateString &= ",QuantityOnPendingTransfers=@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            SQLUpdateString &= ",AssemblyBuildPoint=@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            SQLUpdateString &= ",UserData=@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLUpdateString &= ",LSData=@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLUpdateString &= ",LSData=@LSData"
                            End If
                        End If

                        ' Example: only QuantityOnHand set gives "UPDATE itemsites Set
                        ' ,QuantityOnHand=@QuantityOnHand", which becomes "UPDATE itemsites Set
                        ' QuantityOnHand=@QuantityOnHand".
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            SQLUpdateString &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated += 1

                Else

                    SQLStringField = ""
                    SQLStringValue = ""

                    'INSERT
                    SQLUpdateString = "INSERT INTO itemsites ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' ListID is the only insert column without a leading comma, so it must
                        ' stay first.
                        If sitem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", sitem.ListID)
                            SQLStringField &= "ListID"
                            SQLStringValue &= "@ListID"
                        End If

                        If sitem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sitem.TimeCreated))
                            SQLStringField &= ",TimeCreated"
                            SQLStringValue &= ",@TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sitem.TimeModified))
                            SQLStringField &= ",TimeModified"
                            SQLStringValue &= ",@TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", sitem.EditSequence)
                            SQLStringField &= ",EditSequence"
                            SQLStringValue &= ",@EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID)
                            SQLStringField &= ",ItemInvAssemblyRef_ListID"
                            SQLStringValue &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName)
                            SQLStringField &= ",ItemInvAssemblyRef_FullName"
                            SQLStringValue &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID)
                            SQLStringField &= ",ItemInventoryRef_ListID"
                            SQLStringValue &= ",@ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName)
                            SQLStringField &= ",ItemInventoryRef_FullName"
                            SQLStringValue &= ",@ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", sitem.InvSiteRef_ListID)
                            SQLStringField &= ",InvSiteRef_ListID"
                            SQLStringValue &= ",@InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", sitem.InvSiteRef_FullName)
                            SQLStringField &= ",InvSiteRef_FullName"
                            SQLStringValue &= ",@InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID)
                            SQLStringField &= ",InvSiteLocRef_ListID"
                            SQLStringValue &= ",@InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName)
                            SQLStringField &= ",InvSiteLocRef_FullName"
                            SQLStringValue &= ",@InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.AddWithValue("@ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel))
                            SQLStringField &= ",ReorderLevel"
                            SQLStringValue &= ",@ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand))
                            SQLStringField &= ",QuantityOnHand"
                            SQLStringValue &= ",@QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders))
                            SQLStringField &= ",QuantityOnPurchaseOrders"
                            SQLStringValue &= ",@QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders))
                            SQLStringField &= ",QuantityOnSalesOrders"
                            SQLStringValue &= ",@QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns))
                            SQLStringField &= ",QuantityToBeBuiltByPendingBuildTxns"
                            SQLStringValue &= ",@QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.AddWithValue("@QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns))
                            SQLStringField &= ",QuantityRequiredByPendingBuildTxns"
                            SQLStringValue &= ",@QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.AddWithValue("@QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers))
                            SQLStringField &= ",QuantityOnPendingTransfers"
                            SQLStringValue &= ",@QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.AddWithValue("@AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint))
                            SQLStringField &= ",AssemblyBuildPoint"
                            SQLStringValue &= ",@AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", sitem.UserData)
                            SQLStringField &= ",UserData"
                            SQLStringValue &= ",@UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",@LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",@LSData"
                            End If
                        End If

                        ' Assembles the insert from the two lists, e.g. "INSERT INTO itemsites (
                        ' ListID,TimeModified ) VALUES ( @ListID,@TimeModified )".
                        SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next

        ' Items pass on oConnMySQL, after all itemsites rows have been handled.
        For Each sitem As SDKCore10.ItemSites In _itemSitesList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Delete existing database entry
                DeleteListRecordFromDB("items", sitem.ListID, False)

                SQLStringField = ""
                SQLStringValue = ""

                'INSERT
                SQLUpdateString = "INSERT INTO items ( "

                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()

                    If sitem.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", sitem.ListID)
                        SQLStringField &= "ListID"
                        SQLStringValue &= "@ListID"
                    End If

                    ' Every items row carries TableNameDB as its TableName.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLStringField &= ",TableName"
                    SQLStringValue &= ",@TableName"

                    SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With

                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same two passes on oConnOracle with OracleCommand. The SQL uses :name markers, and
    ''' OracleParameter names carry no prefix. OracleCommand binds by position unless BindByName is
    ''' set, so the order in which parameters are added must follow the markers in the text.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemSitesList As List(Of SDKCore10.ItemSites))

        Dim sqlString As String = ""
        Dim SQLUpdateString As String = ""
        Dim SQLStringField As String = ""
        Dim SQLStringValue As String = ""
        Dim SQLRecordCount As Object = 0

        For Each sitem As SDKCore10.ItemSites In _itemSitesList

            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If       'Should we continue????

                gRecordSent += 1

                SQLUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSites")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Get record count.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Or gRefreshDatabase = True Then
                    ' The Oracle COUNT lookup uses the :ListID marker; it has a single parameter,
                    ' so binding by position is enough.
                    sqlString = "SELECT COUNT(*) FROM itemsites WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlString, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(sitem.ListID, "")))
                    SQLRecordCount = commandOracle.ExecuteScalar()
                End If

                ' A count above zero updates the existing row; otherwise the record is inserted.
                If SQLRecordCount > 0 Then

                    'UPDATE
                    SQLUpdateString = "UPDATE itemsites Set "

                    ' SET parameters are added in the same order as their markers appear, and
                    ' ListID comes last to match the WHERE clause that ends the text.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If sitem.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(sitem.TimeCreated)))
                            SQLUpdateString &= "TimeCreated=:TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(sitem.TimeModified)))
                            SQLUpdateString &= ",TimeModified=:TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", sitem.EditSequence))
                            SQLUpdateString &= ",EditSequence=:EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID))
                            SQLUpdateString &= ",ItemInvAssemblyRef_ListID=:ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName))
                            SQLUpdateString &= ",ItemInvAssemblyRef_FullName=:ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID))
                            SQLUpdateString &= ",ItemInventoryRef_ListID=:ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName))
                            SQLUpdateString &= ",ItemInventoryRef_FullName=:ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", sitem.InvSiteRef_ListID))
                            SQLUpdateString &= ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", sitem.InvSiteRef_FullName))
                            SQLUpdateString &= ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID))
                            SQLUpdateString &= ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName))
                            SQLUpdateString &= ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.Add(New OracleParameter("ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel)))
                            SQLUpdateString &= ",ReorderLevel=:ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand)))
                            SQLUpdateString &= ",QuantityOnHand=:QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders)))
                            SQLUpdateString &= ",QuantityOnPurchaseOrders=:QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders)))
                            SQLUpdateString &= ",QuantityOnSalesOrders=:QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns)))
                            SQLUpdateString &= ",QuantityToBeBuiltByPendingBuildTxns=:QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns)))
                            SQLUpdateString &= ",QuantityRequiredByPendingBuildTxns=:QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers)))
                            SQLUpdateString &= ",QuantityOnPendingTransfers=:QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.Add(New OracleParameter("AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint)))
                            SQLUpdateString &= ",AssemblyBuildPoint=:AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", sitem.UserData))
                            SQLUpdateString &= ",UserData=:UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                SQLUpdateString &= ",LSData=:LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                SQLUpdateString &= ",LSData=:LSData"
                            End If
                        End If

                        ' Example: only ReorderLevel set gives "UPDATE itemsites Set
                        ' ,ReorderLevel=:ReorderLevel", which becomes "UPDATE itemsites Set
                        ' ReorderLevel=:ReorderLevel".
                        SQLUpdateString = SQLUpdateString.Replace("UPDATE itemsites Set ,", "UPDATE itemsites Set ")
                        If sitem.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", sitem.ListID))
                            SQLUpdateString &= " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated += 1

                Else

                    SQLStringField = ""
                    SQLStringValue = ""

                    'INSERT
                    SQLUpdateString = "INSERT INTO itemsites ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' ListID is added first, both as a parameter and in both lists, so
                        ' positional binding lines up with the VALUES markers.
                        If sitem.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", sitem.ListID))
                            SQLStringField &= "ListID"
                            SQLStringValue &= ":ListID"
                        End If

                        If sitem.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(sitem.TimeCreated)))
                            SQLStringField &= ",TimeCreated"
                            SQLStringValue &= ",:TimeCreated"
                        End If
                        If sitem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(sitem.TimeModified)))
                            SQLStringField &= ",TimeModified"
                            SQLStringValue &= ",:TimeModified"
                        End If
                        If sitem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", sitem.EditSequence))
                            SQLStringField &= ",EditSequence"
                            SQLStringValue &= ",:EditSequence"
                        End If
                        If sitem.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", sitem.ItemInvAssemblyRef_ListID))
                            SQLStringField &= ",ItemInvAssemblyRef_ListID"
                            SQLStringValue &= ",:ItemInvAssemblyRef_ListID"
                        End If
                        If sitem.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", sitem.ItemInvAssemblyRef_FullName))
                            SQLStringField &= ",ItemInvAssemblyRef_FullName"
                            SQLStringValue &= ",:ItemInvAssemblyRef_FullName"
                        End If
                        If sitem.ItemInventoryRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_ListID", sitem.ItemInventoryRef_ListID))
                            SQLStringField &= ",ItemInventoryRef_ListID"
                            SQLStringValue &= ",:ItemInventoryRef_ListID"
                        End If
                        If sitem.ItemInventoryRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInventoryRef_FullName", sitem.ItemInventoryRef_FullName))
                            SQLStringField &= ",ItemInventoryRef_FullName"
                            SQLStringValue &= ",:ItemInventoryRef_FullName"
                        End If
                        If sitem.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", sitem.InvSiteRef_ListID))
                            SQLStringField &= ",InvSiteRef_ListID"
                            SQLStringValue &= ",:InvSiteRef_ListID"
                        End If
                        If sitem.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", sitem.InvSiteRef_FullName))
                            SQLStringField &= ",InvSiteRef_FullName"
                            SQLStringValue &= ",:InvSiteRef_FullName"
                        End If
                        If sitem.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", sitem.InvSiteLocRef_ListID))
                            SQLStringField &= ",InvSiteLocRef_ListID"
                            SQLStringValue &= ",:InvSiteLocRef_ListID"
                        End If
                        If sitem.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", sitem.InvSiteLocRef_FullName))
                            SQLStringField &= ",InvSiteLocRef_FullName"
                            SQLStringValue &= ",:InvSiteLocRef_FullName"
                        End If
                        If sitem.ReorderLevel <> "" Then
                            .Parameters.Add(New OracleParameter("ReorderLevel", Convert.ToDecimal(sitem.ReorderLevel)))
                            SQLStringField &= ",ReorderLevel"
                            SQLStringValue &= ",:ReorderLevel"
                        End If
                        If sitem.QuantityOnHand <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(sitem.QuantityOnHand)))
                            SQLStringField &= ",QuantityOnHand"
                            SQLStringValue &= ",:QuantityOnHand"
                        End If
                        If sitem.QuantityOnPurchaseOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPurchaseOrders", Convert.ToDecimal(sitem.QuantityOnPurchaseOrders)))
                            SQLStringField &= ",QuantityOnPurchaseOrders"
                            SQLStringValue &= ",:QuantityOnPurchaseOrders"
                        End If
                        If sitem.QuantityOnSalesOrders <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrders", Convert.ToDecimal(sitem.QuantityOnSalesOrders)))
                            SQLStringField &= ",QuantityOnSalesOrders"
                            SQLStringValue &= ",:QuantityOnSalesOrders"
                        End If
                        If sitem.QuantityToBeBuiltByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityToBeBuiltByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityToBeBuiltByPendingBuildTxns)))
                            SQLStringField &= ",QuantityToBeBuiltByPendingBuildTxns"
                            SQLStringValue &= ",:QuantityToBeBuiltByPendingBuildTxns"
                        End If
                        If sitem.QuantityRequiredByPendingBuildTxns <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityRequiredByPendingBuildTxns", Convert.ToDecimal(sitem.QuantityRequiredByPendingBuildTxns)))
                            SQLStringField &= ",QuantityRequiredByPendingBuildTxns"
                            SQLStringValue &= ",:QuantityRequiredByPendingBuildTxns"
                        End If
                        If sitem.QuantityOnPendingTransfers <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnPendingTransfers", Convert.ToDecimal(sitem.QuantityOnPendingTransfers)))
                            SQLStringField &= ",QuantityOnPendingTransfers"
                            SQLStringValue &= ",:QuantityOnPendingTransfers"
                        End If
                        If sitem.AssemblyBuildPoint <> "" Then
                            .Parameters.Add(New OracleParameter("AssemblyBuildPoint", Convert.ToDecimal(sitem.AssemblyBuildPoint)))
                            SQLStringField &= ",AssemblyBuildPoint"
                            SQLStringValue &= ",:AssemblyBuildPoint"
                        End If
                        If sitem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", sitem.UserData))
                            SQLStringField &= ",UserData"
                            SQLStringValue &= ",:UserData"
                        End If

                        'LSData
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) = 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",:LSData"
                            ElseIf Date.Compare(Date.Parse(sitem.TimeCreated), Date.Parse(sitem.TimeModified)) < 0 Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                SQLStringField &= ",LSData"
                                SQLStringValue &= ",:LSData"
                            End If
                        End If

                        ' Example: "INSERT INTO itemsites ( ListID,QuantityOnHand ) VALUES (
                        ' :ListID,:QuantityOnHand )", with parameters added in that same order.
                        SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLUpdateString
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try

        Next

        ' Items pass on oConnOracle, run after the itemsites pass; a cancel leaves at once.
        For Each sitem As SDKCore10.ItemSites In _itemSitesList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Delete existing database entry
                DeleteListRecordFromDB("items", sitem.ListID, False)

                SQLStringField = ""
                SQLStringValue = ""

                'INSERT
                SQLUpdateString = "INSERT INTO items ( "

                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()

                    If sitem.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", sitem.ListID))
                        SQLStringField &= "ListID"
                        SQLStringValue &= ":ListID"
                    End If

                    ' TableName is added after ListID, matching its place in the column and value
                    ' lists for positional binding.
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    SQLStringField &= ",TableName"
                    SQLStringValue &= ",:TableName"

                    SQLUpdateString &= SQLStringField & " ) VALUES ( " & SQLStringValue & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = SQLUpdateString
                End With

                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & sitem.ListID & ". " & SQLUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub
#End Region
#End Region

#Region "Walk it"

    ''' <summary>
    ''' Parses a response into ItemSites objects and appends them to the list the caller passes; the
    ''' list is never cleared here. A non-empty _Response is parsed, otherwise gResponse is. Errors
    ''' are logged and leave the list as far as it got.
    ''' </summary>
    Private Sub WalkItemSitesQueryRs(_itemSitesList As List(Of SDKCore10.ItemSites),
                                     Optional ByVal _Response As String = "")
        Try

            ' A cancel before parsing adds nothing to the list.
            If gCancel = True Then Exit Sub

            Dim xmlDoc As New XmlDocument
            ' The threaded path passes the dequeued text, and PopulateBlock passes gResponse
            ' explicitly; Populate and RefreshFromQB pass nothing, so the else branch reads
            ' gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim xlMNodeList As XmlNodeList

            ' Without an ItemSitesQueryRs element nothing is added and no error is raised.
            xlMNodeList = xmlDoc.GetElementsByTagName("ItemSitesQueryRs")
            If xlMNodeList.Count > 0 Then
                ' The first ItemSitesQueryRs node is stored in the gResponseNode module global.
                gResponseNode = xlMNodeList.Item(0)

                ' gStatusCode is read as the module global stands. A negative value skips every
                ' record, and non-numeric text throws into the catch below.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The path starts with //, so it matches ItemSitesRet elements anywhere in the
                    ' document, not only under the node stored in gResponseNode.
                    Dim responseListNode As XmlNodeList = gResponseNode.SelectNodes("//ItemSitesRet")
                    For index As Integer = 0 To responseListNode.Count - 1
                        If gCancel = True Then Exit Sub
                        Dim responseNodeSingle As XmlNode = responseListNode.Item(index)
                        ' Each record is parsed in its own call with its own Try, so one bad
                        ' record does not stop the rest.
                        WalkItemSitesRet(responseNodeSingle, _itemSitesList)

                    Next
                End If
            End If

        Catch ex As Exception
            ' A response that is not valid XML ends up here: it is logged and recorded, and
            ' nothing is added.
            glog.LogEntry(gError, "Error Parsing ItemSites Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSitesQueryRs", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds one ItemSites from one ItemSitesRet node and adds it to the list only after every
    ''' field has been read. Absent elements leave the field at "", which the writers then leave out
    ''' of their SQL.
    ''' </summary>
    Private Sub WalkItemSitesRet(ByVal ItemSitesRet As XmlNode, _itemSitesList As List(Of SDKCore10.ItemSites))

        Try

            If gCancel = True Then Exit Sub

            ' A Nothing node adds no record.
            If ItemSitesRet Is Nothing Then Exit Sub

            ' Each field starts as "", so an element missing from the XML stays "" and the writers
            ' read it as absent.
            Dim itemSites As New SDKCore10.ItemSites

            With itemSites

                ' This pattern repeats for every field: the element is looked up once to test it
                ' and again to read its InnerText, and an empty Then branch leaves the field
                ' untouched.
                If ItemSitesRet.SelectSingleNode("./ListID") Is Nothing Then
                Else : .ListID = ItemSitesRet.SelectSingleNode("./ListID").InnerText
                End If
                ' Times go through DateTimeFromQBToDB before storage. The writers later parse the stored text
                ' with Convert.ToDateTime and Date.Parse.
                If ItemSitesRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                Else : .TimeCreated = DateTimeFromQBToDB(ItemSitesRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                ' Like TimeCreated, the text is converted by DateTimeFromQBToDB before it is
                ' stored.
                If ItemSitesRet.SelectSingleNode("./TimeModified") Is Nothing Then
                Else : .TimeModified = DateTimeFromQBToDB(ItemSitesRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If ItemSitesRet.SelectSingleNode("./EditSequence") Is Nothing Then
                Else : .EditSequence = ItemSitesRet.SelectSingleNode("./EditSequence").InnerText
                End If
                ' The XML element ItemInventoryAssemblyRef fills the ItemInvAssemblyRef fields.
                ' Its ListID and FullName children are read only when the reference element
                ' exists, and each child may still be absent on its own.
                If ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef") Is Nothing Then
                Else
                    If ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID") Is Nothing Then
                    Else : .ItemInvAssemblyRef_ListID = ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID").InnerText
                    End If
                    If ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName") Is Nothing Then
                    Else : .ItemInvAssemblyRef_FullName = ItemSitesRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName").InnerText
                    End If
                End If
                ' ItemInventoryRef fills the ItemInventoryRef fields the same way. Both item
                ' reference ListIDs later go into gTxnLineItemIDKEY.
                If ItemSitesRet.SelectSingleNode("./ItemInventoryRef") Is Nothing Then
                Else
                    If ItemSitesRet.SelectSingleNode("./ItemInventoryRef/ListID") Is Nothing Then
                    Else : .ItemInventoryRef_ListID = ItemSitesRet.SelectSingleNode("./ItemInventoryRef/ListID").InnerText
                    End If
                    If ItemSitesRet.SelectSingleNode("./ItemInventoryRef/FullName") Is Nothing Then
                    Else : .ItemInventoryRef_FullName = ItemSitesRet.SelectSingleNode("./ItemInventoryRef/FullName").InnerText
                    End If
                End If
                ' InventorySiteRef fills the InvSiteRef fields.
                If ItemSitesRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                Else
                    If ItemSitesRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                    Else : .InvSiteRef_ListID = ItemSitesRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    End If
                    If ItemSitesRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                    Else : .InvSiteRef_FullName = ItemSitesRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                    End If
                End If
                ' InventorySiteLocationRef fills the InvSiteLocRef fields; missing children leave
                ' them "".
                If ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                Else
                    If ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                    Else : .InvSiteLocRef_ListID = ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    End If
                    If ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                    Else : .InvSiteLocRef_FullName = ItemSitesRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                    End If
                End If
                ' Quantity fields are kept as the raw element text; the writers convert them to
                ' Decimal, so any format issue only shows up while writing.
                If ItemSitesRet.SelectSingleNode("./ReorderLevel") Is Nothing Then
                Else : .ReorderLevel = ItemSitesRet.SelectSingleNode("./ReorderLevel").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityOnHand") Is Nothing Then
                Else : .QuantityOnHand = ItemSitesRet.SelectSingleNode("./QuantityOnHand").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityOnPurchaseOrders") Is Nothing Then
                Else : .QuantityOnPurchaseOrders = ItemSitesRet.SelectSingleNode("./QuantityOnPurchaseOrders").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityOnSalesOrders") Is Nothing Then
                Else : .QuantityOnSalesOrders = ItemSitesRet.SelectSingleNode("./QuantityOnSalesOrders").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityToBeBuiltByPendingBuildTxns") Is Nothing Then
                Else : .QuantityToBeBuiltByPendingBuildTxns = ItemSitesRet.SelectSingleNode("./QuantityToBeBuiltByPendingBuildTxns").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityRequiredByPendingBuildTxns") Is Nothing Then
                Else : .QuantityRequiredByPendingBuildTxns = ItemSitesRet.SelectSingleNode("./QuantityRequiredByPendingBuildTxns").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./QuantityOnPendingTransfers") Is Nothing Then
                Else : .QuantityOnPendingTransfers = ItemSitesRet.SelectSingleNode("./QuantityOnPendingTransfers").InnerText
                End If
                If ItemSitesRet.SelectSingleNode("./AssemblyBuildPoint") Is Nothing Then
                Else : .AssemblyBuildPoint = ItemSitesRet.SelectSingleNode("./AssemblyBuildPoint").InnerText
                End If

            End With

            ' The record is appended only after every field has been read; an exception above
            ' drops this record alone.
            _itemSitesList.Add(itemSites)

        Catch ex As Exception
            ' Only the exception message is logged, without the record's ListID, and then NewError
            ' records it.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSitesRet", ex.Message, "")
        End Try

    End Sub


#End Region

End Class
