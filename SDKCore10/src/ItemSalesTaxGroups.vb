' Moves item sales tax group records between QuickBooks and a relational database, in both
' directions. Populate and RefreshFromQB send XML queries to QuickBooks and turn each reply into
' ItemSalesTaxGroup objects with WalkItemSalesTaxGroupQueryRs. They pass the list to
' SendResponseToDatabase, which picks a writer for Access, SQL Server or Azure, MySQL or Oracle;
' the writer stores the group row, its itemsalestaxrefret child rows and a row in the shared items
' table. Large tables are read page by page through an iterator, either inline or with a second
' thread that fills a queue this thread drains. UpdateQB runs the other way, loading rows marked
' delete, add, update or refresh and sending one QuickBooks request per row. Most state passes
' through shared globals such as gResponse, gStatusCode, gRetCount and gCancel, so each QuickBooks
' call must be followed by the reads of those globals before the next call replaces them.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Threading
Imports SDKDB10
Imports System.Data.OleDb
Imports Enumerations

''' <summary>
''' The public entry points are GetItemSalesTaxGroupsNameFromQB, Populate, RefreshFromQB and
''' UpdateQB. Each reports progress through the events below and checks gCancel between steps,
''' raising CancelEvent and returning early when it is set. An instance keeps its working lists and
''' the two queues as fields, and only PopulateBlockMultiThreat starts a second thread that uses
''' them.
''' </summary>
Public Class ItemSalesTaxGroups
    ''' <summary>
    ''' Working list for the read paths. Populate, the block readers, RefreshFromQB, RefreshRecords,
    ''' AddRecords and ModRecords each assign a new list here before parsing into it, and
    ''' GetItemSalesTaxGroupsNameFromQB returns it to the caller. The list is replaced rather than
    ''' cleared, so a list a caller already holds is not emptied by a later call.
    ''' </summary>
    Public itemSalesTaxGroupList As New List(Of ItemSalesTaxGroup)
    ''' <summary>
    ''' Filled only by UpdateQB, from four database readers in the order refresh, update, add,
    ''' delete. That is also the order in which the rows are processed, because the dispatch loop
    ''' walks the list front to back. Each entry receives its child ItemSalesTaxRef rows before any
    ''' request is sent.
    ''' </summary>
    Public itemSalesTaxGroupListToUpd As New List(Of ItemSalesTaxGroup)
    ''' <summary>
    ''' QuickBooks-side table name, passed to the request, trace and error calls in this class and
    ''' used to name the request in the name-only query.
    ''' </summary>
    Public Const TableNameQB = "ItemSalesTaxGroup"
    ''' <summary>
    ''' Database table name used for table creation, clearing, deletes, operation-field updates and
    ''' the TableName column of items. The SQL statements in the writers spell the same name out as
    ''' literal text instead of using this constant, so a rename has to change both.
    ''' </summary>
    Public Const TableNameDB = "itemsalestaxgroup"
    Public Const EnumTableName = Enumerations.qbTableName.ItemSalesTaxGroup
    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True
    Public Const FullPopulate = True
    Public Const RefreshAllows = True
    ''' <summary>
    ''' Running count of records received so far in a paged read. It is compared with gtotalRecord
    ''' to decide whether another page is needed, and it is zeroed at the start of each block read.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' StatusEvent carries status text and RecordEvent a (done, total) pair. CancelEvent is raised
    ''' when gCancel is seen. ChildTableEvent and ChildRecordEvent report progress while the
    ''' itemsalestaxrefret rows are written.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ChildTableEvent(_TableName As String)
    Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raw XML replies waiting to be parsed on the fetch thread. That thread pauses while more than
    ''' ten replies are waiting.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed pages handed from GetRecordsFromQb to PopulateBlockMultiThreat. Each Enqueue and
    ''' Dequeue is done under SyncLock on this queue object itself.
    ''' </summary>
    Private mItemSalesTaxGroupParsedQueue As New Queue(Of List(Of ItemSalesTaxGroup))

    ''' <summary>
    ''' Returns the groups with only the Name element requested, through an IncludeRetElement tag,
    ''' so the other properties of each returned object stay at their defaults. It does not throw: a
    ''' cancel, an empty reply, a "-1" status or a caught exception each end in returning a list,
    ''' which may be empty, and errors are logged instead of raised. Nothing is written to the
    ''' database.
    ''' </summary>
    Public Function GetItemSalesTaxGroupsNameFromQB() As List(Of ItemSalesTaxGroup)
        Dim _includeRetElementList As New List(Of String)
        Try

            ' A fresh list per call keeps names from an earlier call out of the result; the early
            ' returns below hand back this empty list.
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemSalesTaxGroupList
            End If
            ' This uses the count request for full-populate tables, and the answer is read from
            ' gRetCount as text. Only the exact string "0" skips the name query. The code then
            ' falls to the status-message checks below, which choose between a warning and an
            ' error log.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemSalesTaxGroup)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Sales Tax Groups name...")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxGroupList
                End If
                _includeRetElementList.Add("Name")
                ' Name is the only element listed, so each Ret node in the reply is reduced to
                ' that field. WalkItemSalesTaxGroupRet copes with this because it reads each field
                ' only when its node exists.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", _includeRetElementList)
                RaiseEvent StatusEvent("QuickBooks Queried: Item Sales Tax Groups name retrieved")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSalesTaxGroupList
                End If
                ' An empty gResponse means no reply text came back; gStatusMessage is logged as
                ' the reason and the empty list is returned.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                    Return itemSalesTaxGroupList
                End If
                ' The checks that follow read gStatusCode and gStatusMessage after GetAttributes.
                ' "-1" is a failure and returns a new empty list, and "0" is success and parses
                ' the reply. Any other code leaves this block and reaches the message test below.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                    Return New List(Of ItemSalesTaxGroup)
                Else
                    If gStatusCode = "0" Then
                        WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList)
                        Return itemSalesTaxGroupList
                    End If
                End If
            End If
            ' The message is compared as exact text. The no-matching-object case is logged as a
            ' warning and every other failure as an error, and both return the list, which is
            ' still empty on this path. This point is reached when the count was "0" or the status
            ' code was neither "-1" nor "0".
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSalesTaxGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemSalesTaxGroupList
            Else
                glog.LogEntry(gError, "Error GetItemSalesTaxGroupsNameFromQB  ItemSalesTaxGroup   Table. " & gStatusMessage, gMyName, False)
            End If
            Return itemSalesTaxGroupList
        Catch ex As Exception
            ' The exception is logged and also recorded through NewError under this table name;
            ' the caller still gets a list, not an exception.
            glog.LogEntry(gError, "Error GetItemSalesTaxGroupsNameFromQB ItemSalesTaxGroup  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error GetItemSalesTaxGroupsNameFromQB ", ex.Message, "")
            Return itemSalesTaxGroupList
        End Try
    End Function

    ''' <summary>
    ''' Fills the database table from QuickBooks. It asks for the record count first. When the count
    ''' exceeds gTask.AmountRecordsPerQuery, the result comes from PopulateBlock or
    ''' PopulateBlockMultiThreat; otherwise one request reads everything. On this path False means a
    ''' cancel, an empty reply, a "-1" status, no database connection or a caught exception. True is
    ''' also returned, after a warning, when nothing was written, such as in the no-matching-object
    ''' case.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ItemSalesTaxGroup Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemSalesTaxGroup Table.")

            ' gRecordSent counts rows handed to the writers. It is zeroed here and again just
            ' before writing, so the writers' counts start from this run.
            gRecordSent = 0

            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            '_________________________________________________________________________________________________________
            '           1.  Query Request record count to QB
            '_________________________________________________________________________________________________________
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' _____________________________________________________________________________________________________________________


            GetRecordCount(TableNameQB, qbTableName.ItemSalesTaxGroup)
            ' _____________________________________________________________________________________________________________________

            '_________________________________________________________________________________________________________
            '           2. Check the amount of expected records. 
            '               If not 0, Send Request Query to QB
            '_________________________________________________________________________________________________________


            If gRetCount <> "0" Then
                ' A gRetCount that is not an integer fails TryParse and falls through to the
                ' single-request path. Example: with AmountRecordsPerQuery at 500, a count of 1200
                ' goes to a paged reader, while 300 or exactly 500 stays here because the test is
                ' strictly greater than. TryParse leaves the parsed value in gtotalRecord, which
                ' the paged readers start from.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between the two paged readers. Both are
                        ' returned from directly, so nothing below runs for a large table.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()

                        Else
                            Return PopulateBlock()
                        End If

                    End If
                End If


                '_________________________________________________________________________________________________________
                '                  1.Call Query Details to send Request to QB
                '                       No errors               Trace result to database    
                '                       With errors             Send erors and return to database
                '_________________________________________________________________________________________________________
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' One request fetches the whole table; the reply lands in gResponse, which the
                ' checks and the parser below read.
                SendRequestToQB(TableNameQB, qbTableName.ItemSalesTaxGroup)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                    Return False
                End If


                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    ' The trace is saved before parsing, so a reply that later fails to parse is
                    ' still recorded.
                    TracePopulateSave(TableNameQB, "")
                    WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The target table is reset only when gAppendData is "del" and
                    ' gTableHasRecords is False. It is recreated when gCreateTablesFromScratch is
                    ' set and emptied through DeleteRecordFromDB otherwise. When gTableHasRecords
                    ' is True neither step runs, and the writers' existence lookup then lets
                    ' matching rows be updated in place by ListID.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The writers use the shared connection objects for the configured database
                    ' type, so the connection has to be open before SendResponseToDatabase. On
                    ' failure CancelEvent is raised and False returned, after any table reset
                    ' above has already run.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ItemSalesTaxGroup Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is set to the number of parsed records so the RecordEvent totals
                    ' raised by the writers match this batch, and gRecordSent restarts at zero for
                    ' it.
                    gtotalRecord = itemSalesTaxGroupList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(itemSalesTaxGroupList)

                    Return True
                End If
            End If
            'NoQBObjectFound
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' An empty table, or one this QuickBooks version does not support, is not a
                ' failure here: Populate logs a warning and returns True. It does the same for the
                ' other unpopulated outcome just below.
                glog.LogEntry(gWarning, "ItemSalesTaxGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate ItemSalesTaxGroup Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemSalesTaxGroup  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Reads the table with two threads. GetRecordsFromQb asks QuickBooks for pages and queues each
    ''' parsed list. This thread resets the table, opens the database and writes each queued list as
    ''' it appears. True is returned once the fetch thread has ended and the queue is empty; a
    ''' cancel, a missing connection or a caught exception returns False.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' Counts down by one page size for each list written, starting from the total Populate
        ' parsed. Example: 1200 expected with 500 per page goes 700, 200, -300. Once it is not
        ' positive, only a live fetch thread or a non-empty queue keeps the loop going.
        Dim remainingRecords As Integer = gtotalRecord
        Try
            ' Fresh queues and a zeroed count must be in place before the fetch thread starts.
            ' That thread uses them from its first step and would otherwise mix in lists left from
            ' an earlier run.
            mResponseQueue = New Queue(Of String)
            mItemSalesTaxGroupParsedQueue = New Queue(Of List(Of ItemSalesTaxGroup))
            mRecordCount = 0
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            '_________________________________________________________________________________________________________
            '  To avoid send Cancel event unblock
            '_________________________________________________________________________________________________________
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '_________________________________________________________________________________________________________
            '           1.  Delete all table records for refresh option 
            '_________________________________________________________________________________________________________
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            '_________________________________________________________________________________________________________
            '                  2.Call Query Details to send Request to QB
            '                       No errors                   
            '                       With errors             Send erors and return    
            '_________________________________________________________________________________________________________
            Dim QbRecordRetrieval As New Threading.Thread(AddressOf GetRecordsFromQb)
            QbRecordRetrieval.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemSalesTaxGroup Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The loop polls the queue with no wait between empty checks, so this thread stays
            ' busy until a list appears. Cancel is checked at the top of each pass and again
            ' before each write.
            Do
                If gCancel Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Nothing has been parsed yet; the loop polls again until the other thread queues
                ' a chunk. Once that thread has ended and its last chunk is taken, the loop ends.
                If Not QbRecordRetrieval.IsAlive AndAlso mItemSalesTaxGroupParsedQueue.Count = 0 Then Exit Do
                If mItemSalesTaxGroupParsedQueue.Count = 0 Then Continue Do
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    QbRecordRetrieval.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The countdown drops by the configured page size, not by the size of the list
                ' taken, so it only approximates what is left. The thread and queue checks after
                ' the write decide whether to go on.
                remainingRecords = remainingRecords - gTask.AmountRecordsPerQuery
                SyncLock mItemSalesTaxGroupParsedQueue
                    ' The Dequeue takes the same lock the fetch thread holds for Enqueue, so a
                    ' list is never taken while it is being added.
                    itemSalesTaxGroupList = mItemSalesTaxGroupParsedQueue.Dequeue()
                End SyncLock

                ' The writers read gtotalRecord for their RecordEvent totals. The fetch thread
                ' sets it again after its first page, so progress totals can change after the
                ' first list is written.
                SendResponseToDatabase(itemSalesTaxGroupList)

                ' A new list is assigned so the field does not keep a reference to the list just
                ' written.
                itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
                ' More chunks are expected while the countdown is above zero or the fetch thread
                ' can still queue one.
                If remainingRecords > 0 OrElse QbRecordRetrieval.IsAlive OrElse mItemSalesTaxGroupParsedQueue.Count > 0 Then Continue Do
                Exit Do

            Loop

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSalesTaxGroup  Table. " & ex.Message, gMyName, False)
            ' Besides the log entry and NewError, TraceErrorSave records the failure in the trace
            ' for this table.
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Producer for PopulateBlockMultiThreat, run on its own thread. The first iterator request
    ''' sets gtotalRecord from the records returned plus the iterator's remaining count, and later
    ''' requests pass gIteratorID to continue that iterator. Each raw reply goes through
    ''' mResponseQueue and is parsed at once, and the parsed list goes onto
    ''' mItemSalesTaxGroupParsedQueue for the consumer. When this method returns the thread ends,
    ''' which the consumer detects through IsAlive.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim RecordList As New List(Of ItemSalesTaxGroup)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, True)
            mResponseQueue.Enqueue(gResponse)
            ' Example: a first page of 500 with 700 remaining sets gtotalRecord to 1200 and
            ' mRecordCount to 500. CInt throws on empty or non-numeric text, which the Catch below
            ' logs.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)
            ' The reply is peeked for the trace and then dequeued for parsing, so on this thread
            ' the queue holds it only between those two steps.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkItemSalesTaxGroupQueryRs(RecordList, mResponseQueue.Dequeue())

            ' The list is added under the same lock the consumer takes for Dequeue.
            SyncLock mItemSalesTaxGroupParsedQueue
                mItemSalesTaxGroupParsedQueue.Enqueue(RecordList)
            End SyncLock
            ' A new list is made so the one just queued is not added to when the next page is
            ' parsed.
            RecordList = New List(Of ItemSalesTaxGroup)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel seen here ends the thread quietly. The consumer then sees that the thread
            ' has ended, or reads gCancel itself.
            If gCancel Then Exit Sub
            ' Each pass asks the same iterator for its next chunk and adds that chunk's count to
            ' mRecordCount. The loop ends once the counts returned add up to the total from the
            ' first reply, or when a chunk comes back empty.
            Do While mRecordCount < gtotalRecord
                If gCancel Then Exit Sub
                ' Waits in 100 millisecond steps while more than ten raw replies are waiting.
                Do While mResponseQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                ' False marks a follow-on request, and gIteratorID names the iterator the first
                ' request opened. The reply again replaces gResponse and gRetCount, which the
                ' lines below read.
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                RecordList = New List(Of ItemSalesTaxGroup)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkItemSalesTaxGroupQueryRs(RecordList, mResponseQueue.Dequeue())

                SyncLock mItemSalesTaxGroupParsedQueue
                    mItemSalesTaxGroupParsedQueue.Enqueue(RecordList)
                End SyncLock
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit Do
            Loop
        Catch ex As Exception
            ' Aborting the thread from the consumer raises an exception here, recognised by its
            ' message text. That case and a cancel end the thread without logging. Other errors
            ' are logged and recorded; the thread then ends and the consumer drains whatever was
            ' queued.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSalesTaxGroup  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Single-threaded paged read. It requests and writes the first page, then requests each next
    ''' page through gIteratorID and writes it, until the received count reaches gtotalRecord or a
    ''' page is empty. Each page is parsed and written before the next request, so only one page is
    ''' held at a time. Returns False on a cancel, a missing connection or a caught exception,
    ''' otherwise True.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
            '_________________________________________________________________________________________________________
            '  To avoid send Cancel event unblock
            '_________________________________________________________________________________________________________
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '_________________________________________________________________________________________________________
            '                  3.Call Query Details to send Request to QB
            '                       No errors               Trace result to database    
            '                       With errors             Send erors and return to database
            '_________________________________________________________________________________________________________
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The parser is called without reply text, so it reads gResponse from the request just
            ' made.
            WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reset runs once, before the first page is written; pages read in the loop below
            ' are only added or updated.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemSalesTaxGroup Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            SendResponseToDatabase(itemSalesTaxGroupList)
            ' gtotalRecord is set after the first write, so the RecordEvent totals during that
            ' write used the count Populate parsed. From here on the total is the first page's
            ' count plus the iterator's remaining count. Example: 500 returned with 700 remaining
            ' gives 1200.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)
            ' The trace is saved with the running count as text after each written page, so it
            ' shows how far the read got.
            TracePopulateSave(TableNameQB, mRecordCount.ToString())

            ' mRecordCount grows by the size of each page, and the loop stops when it reaches the
            ' total from the first reply, or when a page comes back empty.
            Do While mRecordCount < gtotalRecord
                itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)
                '_________________________________________________________________________________________________________
                '  To avoid send Cancel event unblock
                '_________________________________________________________________________________________________________
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' False with gIteratorID continues the iterator the first request opened.
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTaxGroup, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the zero check, so a zero page leaves mRecordCount
                ' unchanged and ends the loop without parsing or writing.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit Do

                ' The list was replaced at the top of the pass, so only this page's records are
                ' parsed and written.
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemSalesTaxGroupList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            Loop


            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemSalesTaxGroup  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Brings the table up to date from QuickBooks: deleted entries are handled first, then the
    ''' refresh query is sent and its records written. True is returned only when a reply with
    ''' status "0" was parsed and passed to the writers. No change, an empty reply, any other
    ''' status, a cancel or a caught exception each return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ItemSalesTaxGroup Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemSalesTaxGroup Table.")

            gRecordSent = 0

            itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

            '_________________________________________________________________________________________________________
            '                  1.Call Query Details to send Request to QB
            '                       No errors               Trace result to database    
            '                       With errors             Send erors and return to database
            '_________________________________________________________________________________________________________
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted entries are processed before the refresh query. That method catches its own
            ' errors, so a failure there does not stop the refresh.
            HandlesDeletedListFromQB()

            ' The refresh request is sent here and its reply read from gResponse below.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemSalesTaxGroup)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                Return False
            End If


            ' "-1" returns False at once and "0" writes the records. Any other code reaches the
            ' message checks after this block.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemSalesTaxGroup: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                ' The refresh trace is saved before parsing, as Populate does.
                TraceRefreshSave(TableNameQB)
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The progress total is the parsed count, and gRecordSent restarts at zero for
                ' this batch.
                gtotalRecord = itemSalesTaxGroupList.Count
                gRecordSent = 0
                SendResponseToDatabase(itemSalesTaxGroupList)

                Return True
            End If
            'NoQBObjectFound
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' Two forms of the no-match message are recognised, one prefixed with the table
                ' name. Both are logged as information rather than errors and still return False.
                glog.LogEntry(gInfo, "ItemSalesTaxGroup table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "ItemSalesTaxGroup table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ItemSalesTaxGroup table. " & gStatusMessage, gMyName, False)
            End If


            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemSalesTaxGroup table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted entries of this list type and acts on two settings.
    ''' gDeleteDeletedRecordsFromDatabase removes the matching rows from the database, and
    ''' gSendDeletedRecordsToDatabase stores the deleted entries themselves. Both may be on, and the
    ''' deletes run first. Errors are logged and recorded but not passed on, so RefreshFromQB
    ''' continues either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.ItemSalesTaxGroup)
            ' The deleted-list reply has its own status reader. Only status "0" leads to
            ' WalkListDeletedRetQueryRs and the two actions below, which read gListDeletedRetList.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim recordDeleted As Boolean = True
                    ' For each deleted ListID the child rows go first, then the shared items row,
                    ' then the group row itself.
                    For Each _deletedRecord As ListDeletedRet In gListDeletedRetList
                        DeleteChildRecordFromDB("itemsalestaxrefret", _deletedRecord.ListID)
                        DeleteListRecordFromDB("items", _deletedRecord.ListID, False)
                        ' recordDeleted is set True once before the loop. The deleted record is logged
                        ' only while it is still True after this call.
                        DeleteListRecordFromDB(TableNameDB, _deletedRecord.ListID, recordDeleted)
                        If recordDeleted Then glog.LogEntry(gInfo, _deletedRecord.PrintData, "ListDeleted", False)
                    Next
                End If
                ' Each deleted entry in gListDeletedRetList is written as its own record, whether
                ' or not the delete pass above ran.
                If gSendDeletedRecordsToDatabase Then
                    For Each _deletedRecord As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_deletedRecord)
                    Next

                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemSalesTaxGroup table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Pushes database changes to QuickBooks. Rows marked for refresh, update, add and delete are
    ''' loaded, each gets its child ItemSalesTaxRef rows, and each is then dispatched by its
    ''' Operation text. A failure on one row is logged and the loop moves on. Only a cancel or an
    ''' exception outside the per-row handler returns False, and the update trace is saved only
    ''' after the loop finishes.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemSalesTaxGroup table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemSalesTaxGroup table.")

            gRecordSent = 0

            ' Starts at 1 and rises once per row, in both the success path and the Catch, so each
            ' row gets its own id. Example: the third row is sent with 3. Delete and refresh rows
            ' use up a number without sending it.
            Dim _requestID As Integer = 1

            ' Request and response text pairs for this run are gathered here, keyed by ListID; the
            ' handlers add to them.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            itemSalesTaxGroupListToUpd = New List(Of ItemSalesTaxGroup)

            ' The readers share dataReaderObject, so each is read to the end and closed before the
            ' next is opened. A reader that comes back as Nothing is skipped.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim dr As ItemSalesTaxGroup
                Do While dataReaderObject.Read
                    dr = New ItemSalesTaxGroup
                    dr.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(dr)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim dr As ItemSalesTaxGroup
                Do While dataReaderObject.Read
                    dr = New ItemSalesTaxGroup
                    dr.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(dr)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim dr As ItemSalesTaxGroup
                Do While dataReaderObject.Read
                    dr = New ItemSalesTaxGroup
                    dr.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(dr)
                Loop
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim dr As ItemSalesTaxGroup
                Do While dataReaderObject.Read
                    dr = New ItemSalesTaxGroup
                    dr.SetDataFromDB(dataReaderObject)
                    itemSalesTaxGroupListToUpd.Add(dr)
                Loop
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child rows are loaded into each record's itemSalesTaxRefRetList before any request
            ' is built, so the XML builders on ItemSalesTaxGroup can include them.
            For Each _itemSalesTaxGroup In itemSalesTaxGroupListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("itemsalestaxrefret", _itemSalesTaxGroup.ListID)

                Dim dr As ItemSalesTaxRefRet
                Do While dataReaderObject.Read
                    dr = New ItemSalesTaxRefRet
                    dr.SetDataFromDB(dataReaderObject)
                    _itemSalesTaxGroup.itemSalesTaxRefRetList.Add(dr)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            '  Total record to send to QuickBooks
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _itemSalesTaxGroup In itemSalesTaxGroupListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set for each row before dispatch.
                    ' RefreshRecords queries by gIDKEYUpdating, the error records carry it, and
                    ' the refresh, add and modify handlers copy gUserData into the records they
                    ' rewrite.
                    gIDKEYUpdating = _itemSalesTaxGroup.ListID
                    gUserData = _itemSalesTaxGroup.UserData
                    '_________________________________________________________________________________________________
                    '               a)      Delete Operation
                    '_________________________________________________________________________________________________
                    If _itemSalesTaxGroup.Operation = "delete" Then
                        ' Operation is matched as exact lowercase text against "delete", "add",
                        ' "update" and "refresh". A row with any other value sends nothing but
                        ' still uses a request id.
                        DeleteRecords(_itemSalesTaxGroup)
                    End If
                    '_________________________________________________________________________________________________
                    '   BUILD XML and Send Request to QuickBooks   
                    '_________________________________________________________________________________________________
                    '_________________________________________________________________________________________________
                    '               b)      Add Operation
                    '_________________________________________________________________________________________________
                    If _itemSalesTaxGroup.Operation = "add" Then
                        AddRecords(_itemSalesTaxGroup, _requestID)
                    End If
                    '_________________________________________________________________________________________________
                    '               c)      Mod Operation
                    '_________________________________________________________________________________________________
                    If _itemSalesTaxGroup.Operation = "update" Then
                        ModRecords(_itemSalesTaxGroup, _requestID)
                    End If
                    '_________________________________________________________________________________________________
                    '               f)      Refresh Operation
                    '_________________________________________________________________________________________________
                    If _itemSalesTaxGroup.Operation = "refresh" Then
                        RefreshRecords(_itemSalesTaxGroup)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    ' The id is raised in the Catch as well, so the next row does not reuse this
                    ' row's number.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTaxGroup table. ListID:" & _itemSalesTaxGroup.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each row, so a row already started is finished first.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Reached only after the loop has gone through the whole list without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTaxGroup table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Re-reads one record from QuickBooks and writes it to the database. The query uses
    ''' gIDKEYUpdating, which UpdateQB set to this row's ListID; the argument's ListID appears only
    ''' in the exception log. On an error status or an empty reply nothing is written, and the
    ''' failure is logged and recorded.
    ''' </summary>
    Private Sub RefreshRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' ____________________________________________________________________________________________________________________________________________
            '   Send Request Query to QB
            ' ____________________________________________________________________________________________________________________________________________
            SendRequestToQB_ListID(TableNameQB, qbTableName.ItemSalesTaxGroup, gIDKEYUpdating)

            ' The severity, reply and message read just below come from this call.
            GetAttributes(TableNameQB)


            ' _____________________________________________________________________________________________________________________
            '   Check Error to get confirmation message
            '
            '
            ' _____________________________________________________________________________________________________________________
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                '   Overwrite Global variable with the custom dataTable list for this operation.
                itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

                ' _____________________________________________________________________________________________________________________
                '   Extract the attributes from response
                ' _____________________________________________________________________________________________________________________
                WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse)
                ' First assumes the reply held at least one record; an empty parse throws here and
                ' lands in the Catch. The parser never sets UserData, so the value loaded from the
                ' database row is put back before the write.
                itemSalesTaxGroupList.First.UserData = gUserData


                SendResponseToDatabase(itemSalesTaxGroupList)

                ' SetOperationFieldListID is passed only the table and a ListID. In each handler
                ' gOperationResult is set just before it is called.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, itemSalesTaxGroupList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match case gets a warning and is then also logged as an error and
                ' recorded, like any other failure.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemSalesTaxGroup is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database ItemSalesTaxGroup Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemSalesTaxGroup table. ListID:" & _tempItemSalesTaxGroup.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID. When gRefreshDatabase is set, it also removes
    ''' the group row and its child rows from the database. In trial mode it only logs a warning and
    ''' sends nothing.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            '_________________________________________________________________________________________________
            ' BUILD XML and Send Request to QuickBooks   
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempItemSalesTaxGroup.ListID, TableNameQB)

            ' The request and reply are recorded whatever the status. The reply text is joined
            ' with gResponseQBError so an error reply keeps its detail.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gResponse & gResponseQBError))

            ' "0" is success: the delete counter rises and RecordEvent reports it against
            ' gRecordDeleteCount. Example: the second successful delete out of five reports (2,
            ' 5).
            If gStatusCode = "0" Then
                ' _____________________________________________________________________________________________
                '   Track deleted records for progress delete
                '_____________________________________________________________________________________________
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemSalesTaxGroup.ListID, gMyName, False)
                ' With gRefreshDatabase off, the database keeps the row and its operation field is
                ' left unchanged on success.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempItemSalesTaxGroup.ListID, False)

                    DeleteChildRecordFromDB("itemsalestaxrefret", _tempItemSalesTaxGroup.ListID)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemSalesTaxGroup.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                '_____________________________________________________________________________________________________________________
                '   Display error message
                '_____________________________________________________________________________________________________________________

                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemSalesTaxGroup. Record: " & _tempItemSalesTaxGroup.ListID & ". " & gStatusMessage, gMyName, False)
                ' On failure the operation field is set to "Error" only when
                ' gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemSalesTaxGroup table. ListID:" & _tempItemSalesTaxGroup.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one record to QuickBooks. The record is checked, then header, body and footer XML are
    ''' built in gXmlBuilder and sent. On success the counter rises and, with gRefreshDatabase on,
    ''' the database row and its children are replaced by the record from the AddRs reply. Failures
    ''' are logged, recorded and marked "Error".
    ''' </summary>
    Private Sub AddRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup, _requestID As Integer)
        Try
            '_________________________________________________________________________________________________
            ' BUILD XML and Send Request to QuickBooks   
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            '_____________________________________________________________________________________________________________________
            Dim errorMessage As String = ""
            ' An empty string from the check means the record may be sent. Any text is the reason
            ' it may not, which the Else at the end handles.
            errorMessage = _tempItemSalesTaxGroup.CheckBeforeSend_AddRq()
            If errorMessage = "" Then
                ' The header, body and footer calls build one request in gXmlBuilder in that
                ' order, and the header carries this row's request id.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty return from the body builder (which has logged and recorded the
                ' error) ends the method before anything is sent, and marks the record as a failed
                ' add.
                errorMessage = _tempItemSalesTaxGroup.BuildXml_AddRq()
                If errorMessage <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, errorMessage))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                '_____________________________________________________________________________________________________________________
                ' Connect to QuickBooks and begin a request session. 
                gResponse = gXmlBuilder.NewSendRequest

                ' The status fields read below come from the AddRs reply. A non-empty
                ' gResponseQBError makes the result "Error"; otherwise the result is the severity
                ' text.
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If


                ' The request and reply are recorded before the success test, so failed adds are
                ' kept as well.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gResponse))

                ' gRecordAdded counts successful adds only, and only they raise the progress event.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1

                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The row is removed by its database ListID, with its children, and
                        ' rewritten from the reply, so the stored row then matches QuickBooks. The
                        ' operation field is then set through the ListID taken from the reply
                        ' rather than the one the row had.
                        DeleteListRecordFromDB(TableNameDB, _tempItemSalesTaxGroup.ListID, False)
                        DeleteChildRecordFromDB("itemsalestaxrefret", _tempItemSalesTaxGroup.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        '   Overwrite Global variable with the custom dataTable list for this operation.
                        itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

                        ' True selects the AddRs element; without it the parser would look for a
                        ' QueryRs element.
                        WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, True)

                        itemSalesTaxGroupList.First.UserData = gUserData


                        SendResponseToDatabase(itemSalesTaxGroupList)
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, itemSalesTaxGroupList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a refresh, the row is marked "Added" only when
                        ' gSetOperationFieldToResult is on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                        End If
                    End If
                Else
                    ' A failure from QuickBooks always marks the row "Error". A validation failure
                    ' below does so only when gSetOperationFieldToResult is on.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemSalesTaxGroup. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' A validation failure never reaches QuickBooks; the reason is recorded as the
                ' reply text for this ListID.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, errorMessage))
                glog.LogEntry(gError, "ItemSalesTaxGroup table. ListID: " & _tempItemSalesTaxGroup.ListID & ". Error . " & errorMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                End If
                NewError(TableNameQB, "AddRecords", errorMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemSalesTaxGroup table. ListID:" & _tempItemSalesTaxGroup.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Modifies one record in QuickBooks. The request is rebuilt and sent again while the reply
    ''' status is "3200", each time with the EditSequence taken from that reply. On success the
    ''' counter rises and, with gRefreshDatabase on, the database row is rewritten from the ModRs
    ''' reply. Failures are logged, recorded and marked "Error".
    ''' </summary>
    Private Sub ModRecords(_tempItemSalesTaxGroup As ItemSalesTaxGroup, _requestID As Integer)
        Try
            '_________________________________________________________________________________________________
            ' BUILD XML and Send Request to QuickBooks   
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim errorMessage As String = ""
            ' Same contract as the add check: empty text means the record may be sent.
            errorMessage = _tempItemSalesTaxGroup.CheckBeforeSend_ModRq()
            If errorMessage = "" Then
                ' Each pass rebuilds the whole request, so the EditSequence copied in at the end
                ' of the previous pass is the one sent.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty return from the body builder (which has logged and recorded
                    ' the error) ends the method before anything is sent, and marks the record as
                    ' a failed modify.
                    errorMessage = _tempItemSalesTaxGroup.BuildXml_ModRq()
                    If errorMessage <> "" Then
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, errorMessage))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    '_____________________________________________________________________________________________________________________
                    ' Connect to QuickBooks and begin a request session. 
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    ' "3200" is the only status that repeats the loop. Any other reply, success or
                    ' failure, leaves it for the checks below.
                    If gStatusCode <> "3200" Then Exit Do
                    ' This local shadows the class field of the same name, so parsing the retry
                    ' reply leaves itemSalesTaxGroupList alone. ModRs is selected here, and the
                    ' parser accepts status 3200 because it only needs a code of zero or more.
                    Dim itemSalesTaxGroupList As New List(Of ItemSalesTaxGroup)
                    WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, False, True)
                    ' Example: the record was sent with EditSequence 100 and the reply carries
                    ' 105, so the next pass sends 105.
                    _tempItemSalesTaxGroup.EditSequence = itemSalesTaxGroupList.First.EditSequence
                Loop

                ' The result set here is overwritten below: "Updated" on success, "Error" on
                ' failure.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the last request and reply of the retry loop are recorded.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gResponse))
                ' Success needs both a non-error severity and a non-empty reply. Only successful
                ' modifies are counted.
                If (gStatusSeverity <> "Error" And gResponse <> "") Then
                    gRecordUpdated += 1

                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' The result is set to "Updated" before the refresh branch, so the
                    ' operation-field update in either branch writes it.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemSalesTaxGroupList = New List(Of ItemSalesTaxGroup)

                        ' ModRs is selected so the record in the modify reply is parsed. The row
                        ' is not deleted first, so the writer updates it in place when its lookup
                        ' finds the ListID.
                        WalkItemSalesTaxGroupQueryRs(itemSalesTaxGroupList, gResponse, False, True)

                        itemSalesTaxGroupList.First.UserData = gUserData
                        SendResponseToDatabase(itemSalesTaxGroupList)
                        SetOperationFieldListID(TableNameDB, itemSalesTaxGroupList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        ' Without a refresh, the row is marked only when
                        ' gSetOperationFieldToResult is on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSalesTaxGroup. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemSalesTaxGroup.ListID, errorMessage))
                glog.LogEntry(gError, "ItemSalesTaxGroup table. ListID: " & _tempItemSalesTaxGroup.ListID & ". Error . " & errorMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemSalesTaxGroup.ListID)
                End If
                NewError(TableNameQB, "ModRecords", errorMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSalesTaxGroup table. ListID:" & _tempItemSalesTaxGroup.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the writer for the configured database; SQL Server and Azure share one.
    ''' Any other database type writes nothing, and errors from the writer are only logged.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Try


            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_itemSalesTaxGroupList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_itemSalesTaxGroupList)

            End Select


        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSalesTaxGroup Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a list to Access through oConnAccess in three passes. First each group row is updated
    ''' or inserted in itemsalestaxgroup; then each group's child rows in itemsalestaxrefret are
    ''' replaced; then each group's row in the shared items table is replaced. An error on one row
    ''' is logged and recorded, and the pass moves to the next row. A cancel leaves the method at
    ''' once, possibly between passes.
    ''' </summary>
    Private Sub AccessPopulate(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        '  declare db objects
        Dim sSql As String = ""
        Dim sqlUpdateString As String = ""
        Dim sqlColumnString As String = ""
        Dim sqlValueString As String = ""
        ' Holds the COUNT(*) result from ExecuteScalar as an Object, and the > 0 test compares it
        ' by late binding. It is declared once for the whole list and set only when the lookup
        ' runs.
        Dim rowCount As Object = 0
        ' Sum of child rows across the whole list. It is built in the first pass and used as the
        ' total in ChildRecordEvent in the second.
        Dim queryCount As Long = 0

        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList


            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts rows attempted, including ones whose write later fails.
                gRecordSent += 1
                sqlUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                '_____________________________________________________________________________________________
                '   Validates if the record already exists in the table
                '________________________________________________________________________________________________
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    ' The lookup runs when gSupportUserDataField is on, gAppendData is empty or
                    ' gTableHasRecords is True. These settings do not change inside the loop, so
                    ' either each row is looked up or none is. With none, rowCount stays 0 and
                    ' each row is inserted.
                    sSql = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sSql, oConnAccess)
                    ' A Nothing ListID becomes an empty string, so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(dr.ListID, ""))
                    rowCount = commandAccess.ExecuteScalar()
                End If


                ' Example: a COUNT(*) of 1 for an existing ListID sends the row to UPDATE, and 0
                ' sends it to INSERT.
                If rowCount > 0 Then
                    ' This row already exists. update.

                    sqlUpdateString = "UPDATE itemsalestaxgroup Set "
                    ' OleDb binds parameters by position, not by name, so the order of the
                    ' AddWithValue calls must match the order in which the placeholders appear in
                    ' the text. Here both grow in the same sequence, with @ListID last for the
                    ' WHERE clause.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Every later column starts with a comma. Without TimeCreated the leading
                        ' comma is removed before the WHERE is added.
                        If dr.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are text from the parser and are
                            ' converted here. Text that Convert.ToDateTime cannot read throws, and
                            ' the row's Catch logs it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlUpdateString = sqlUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlUpdateString = sqlUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlUpdateString = sqlUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlUpdateString = sqlUpdateString & ",Name=@Name"
                        End If
                        ' BarCodeValue and ItemDesc are always set in an update, as DBNull when
                        ' empty, so a value removed in QuickBooks is cleared here too. The other
                        ' fields are set only when non-empty, so an empty one keeps its stored
                        ' value.
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",BarCodeValue=@BarCodeValue"
                        If dr.IsActive <> "" Then
                            ' IsActive arrives as text and is converted with Convert.ToBoolean,
                            ' which accepts "true" or "false" in any case and throws on anything
                            ' else.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlUpdateString = sqlUpdateString & ",IsActive=@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",ItemDesc=@ItemDesc"
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlUpdateString = sqlUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlUpdateString = sqlUpdateString & ",UserData=@UserData"
                        End If
                        ' With gSetLSDataQBAddedQBUpdated on, LSData is "QBAdded" when the created
                        ' and modified times are equal and "QBUpdated" when the modified time is
                        ' later. An earlier modified time writes nothing. Example: created 10:00
                        ' and modified 10:05 gives "QBUpdated". Date.Parse throws on an empty
                        ' time, which the row's Catch logs.
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        sqlUpdateString = sqlUpdateString.Replace("UPDATE itemsalestaxgroup Set ,", "UPDATE itemsalestaxgroup Set ")
                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlUpdateString = sqlUpdateString & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded are shared totals, and together they give the
                    ' progress count below.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' This row is NOT in the database - insert.
                    sqlColumnString = ""
                    sqlValueString = ""
                    sqlUpdateString = "INSERT INTO itemsalestaxgroup ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' An insert names only the non-empty fields, so a column left out takes
                        ' the database default. The column list and value list grow in step with
                        ' the parameters, which keeps OleDb's positional binding matched.
                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlColumnString = sqlColumnString & "ListID"
                            sqlValueString = sqlValueString & "@ListID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlColumnString = sqlColumnString & ",TimeCreated"
                            sqlValueString = sqlValueString & ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlColumnString = sqlColumnString & ",TimeModified"
                            sqlValueString = sqlValueString & ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlColumnString = sqlColumnString & ",EditSequence"
                            sqlValueString = sqlValueString & ",@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlColumnString = sqlColumnString & ",Name"
                            sqlValueString = sqlValueString & ",@Name"
                        End If
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                            sqlColumnString = sqlColumnString & ",BarCodeValue"
                            sqlValueString = sqlValueString & ",@BarCodeValue"
                        End If
                        If dr.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlColumnString = sqlColumnString & ",IsActive"
                            sqlValueString = sqlValueString & ",@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                            sqlColumnString = sqlColumnString & ",ItemDesc"
                            sqlValueString = sqlValueString & ",@ItemDesc"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlColumnString = sqlColumnString & ",ExternalGUID"
                            sqlValueString = sqlValueString & ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlColumnString = sqlColumnString & ",UserData"
                            sqlValueString = sqlValueString & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            End If
                        End If
                        sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress is rows added plus rows updated, against gtotalRecord. Example: 40
                ' added and 10 updated out of 120 reports (50, 120). Neither counter is reset in
                ' this class, so the figure includes earlier batches.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Child counts are summed only for rows whose write succeeded, since a failed row
                ' jumps past this line to the Catch.
                queryCount += dr.itemSalesTaxRefRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")

            End Try
        Next
        ' Save data for table on dictionary by getting the information from the QB Response Data
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList
            ' Child rows are written only when gSupportSubTablesPopulate is on, and only for
            ' groups that have children in the reply. A group with none keeps any child rows
            ' already stored.
            If gSupportSubTablesPopulate Then
                If dr.itemSalesTaxRefRetList.Count > 0 Then

                    Try
                        ' Delete All occurrence of the record from the databaset
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The stored child rows for this group are deleted and then inserted again
                        ' from the reply, so their count and order match QuickBooks after the
                        ' pass.
                        DeleteChildRecordFromDB("itemsalestaxrefret", dr.ListID)
                        RaiseEvent ChildTableEvent("ItemSalesTaxRef")
                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                        Dim queryChildCount As Long = 0
                        For Each _itemSalesTaxRefRet As ItemSalesTaxRefRet In dr.itemSalesTaxRefRetList

                            queryChildCount += 1
                            ' queryChildCount restarts at 1 for each group, while queryCount is
                            ' the total for the whole list. Example: two groups with 3 and 2
                            ' children report (1,5), (2,5), (3,5), then (1,5), (2,5).
                            RaiseEvent ChildRecordEvent(queryChildCount, queryCount)

                            sqlColumnString = ""
                            sqlValueString = ""
                            sqlUpdateString = "INSERT INTO itemsalestaxrefret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _itemSalesTaxRefRet.ItemSalesTaxRef_ListID)
                                    sqlColumnString = sqlColumnString & "ItemSalesTaxRef_ListID"
                                    sqlValueString = sqlValueString & "@ItemSalesTaxRef_ListID"
                                End If

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _itemSalesTaxRefRet.ItemSalesTaxRef_FullName)
                                    sqlColumnString = sqlColumnString & ",ItemSalesTaxRef_FullName"
                                    sqlValueString = sqlValueString & ",@ItemSalesTaxRef_FullName"
                                End If

                                If _itemSalesTaxRefRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemSalesTaxRefRet.PARENT_IDKEY)
                                    sqlColumnString = sqlColumnString & ",PARENT_IDKEY"
                                    sqlValueString = sqlValueString & ",@PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number. The parser numbers children from 1,
                                ' so parsed children carry a SeqNum.
                                If _itemSalesTaxRefRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemSalesTaxRefRet.SeqNum.ToString)
                                    sqlColumnString = sqlColumnString & ",SeqNum"
                                    sqlValueString = sqlValueString & ",@SeqNum"
                                End If

                                sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlUpdateString
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("ItemSalesTaxRef")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            End If
        Next

        ' Third pass: the shared items table gets one row per group, deleted and inserted again
        ' rather than updated.
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' _____________________________________________________________________________________________
                '   ON MainRecords, if exists, add counter to avoid too many deletes (slow the code) 
                '   On those without too many records, check existence, Delete all occurrence of the record
                '   from the database
                ' _____________________________________________________________________________________________
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The items row for this ListID is deleted first and then inserted again.
                DeleteListRecordFromDB("items", dr.ListID, False)
                sqlColumnString = ""
                sqlValueString = ""
                sqlUpdateString = "INSERT INTO items ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()

                    If dr.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", dr.ListID)
                        sqlColumnString = sqlColumnString & "ListID"
                        sqlValueString = sqlValueString & "@ListID"
                    End If
                    If dr.Name <> "" Then
                        ' The group's Name is stored in the FullName column of items.
                        .Parameters.AddWithValue("@FullName", dr.Name)
                        sqlColumnString = sqlColumnString & ",FullName"
                        sqlValueString = sqlValueString & ",@FullName"
                    End If

                    ' TableName is always set, to this table's database name, which tags the items
                    ' row with the table it came from.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlColumnString = sqlColumnString & ",TableName"
                    sqlValueString = sqlValueString & ",@TableName"

                    If dr.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        sqlColumnString = sqlColumnString & ",BarCodeValue"
                        sqlValueString = sqlValueString & ",@BarCodeValue"
                    End If
                    If dr.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                        sqlColumnString = sqlColumnString & ",ExternalGUID"
                        sqlValueString = sqlValueString & ",@ExternalGUID"
                    End If
                    sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdateString
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next


    End Sub

    ''' <summary>
    ''' Same three passes as AccessPopulate, through oConnSQL with SqlCommand; it is used for both
    ''' SQL Server and Azure. SqlClient binds parameters by name, so each @ name in the text must
    ''' match the name given to AddWithValue.
    ''' </summary>
    Private Sub SQLServerPopulate(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        '  declare db objects
        Dim sSql As String = ""
        Dim sqlUpdateString As String = ""
        Dim sqlColumnString As String = ""
        Dim sqlValueString As String = ""
        ' As in the Access writer, the count result is kept across rows and set only when the
        ' lookup runs.
        Dim rowCount As Object = 0
        Dim queryCount As Long = 0
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                '_____________________________________________________________________________________________
                '   Validates if the record already exists in the table
                '________________________________________________________________________________________________
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    ' The lookup is parameterised on ListID, and the number of rows counted
                    ' decides between UPDATE and INSERT below.
                    sSql = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sSql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(dr.ListID, ""))
                    rowCount = commandSQL.ExecuteScalar()
                End If


                If rowCount > 0 Then
                    ' This row already exists. update.

                    sqlUpdateString = "UPDATE itemsalestaxgroup Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' The SET list starts without a comma only for TimeCreated; each later
                        ' field adds its own leading comma.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlUpdateString = sqlUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlUpdateString = sqlUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlUpdateString = sqlUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlUpdateString = sqlUpdateString & ",Name=@Name"
                        End If
                        ' As in the Access writer, BarCodeValue and ItemDesc are always part of
                        ' the update and become NULL when empty.
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",BarCodeValue=@BarCodeValue"
                        If dr.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlUpdateString = sqlUpdateString & ",IsActive=@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",ItemDesc=@ItemDesc"
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlUpdateString = sqlUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlUpdateString = sqlUpdateString & ",UserData=@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        ' Example: a row without TimeCreated builds "UPDATE itemsalestaxgroup Set
                        ' ,TimeModified=@TimeModified", and this Replace turns it into "UPDATE
                        ' itemsalestaxgroup Set TimeModified=@TimeModified".
                        sqlUpdateString = sqlUpdateString.Replace("UPDATE itemsalestaxgroup Set ,", "UPDATE itemsalestaxgroup Set ")
                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlUpdateString = sqlUpdateString & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' This row is NOT in the database - insert.
                    sqlColumnString = ""
                    sqlValueString = ""
                    sqlUpdateString = "INSERT INTO itemsalestaxgroup ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlColumnString = sqlColumnString & "ListID"
                            sqlValueString = sqlValueString & "@ListID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlColumnString = sqlColumnString & ",TimeCreated"
                            sqlValueString = sqlValueString & ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlColumnString = sqlColumnString & ",TimeModified"
                            sqlValueString = sqlValueString & ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlColumnString = sqlColumnString & ",EditSequence"
                            sqlValueString = sqlValueString & ",@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlColumnString = sqlColumnString & ",Name"
                            sqlValueString = sqlValueString & ",@Name"
                        End If
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                            sqlColumnString = sqlColumnString & ",BarCodeValue"
                            sqlValueString = sqlValueString & ",@BarCodeValue"
                        End If
                        If dr.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlColumnString = sqlColumnString & ",IsActive"
                            sqlValueString = sqlValueString & ",@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                            sqlColumnString = sqlColumnString & ",ItemDesc"
                            sqlValueString = sqlValueString & ",@ItemDesc"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlColumnString = sqlColumnString & ",ExternalGUID"
                            sqlValueString = sqlValueString & ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlColumnString = sqlColumnString & ",UserData"
                            sqlValueString = sqlValueString & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            End If
                        End If
                        sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' RecordEvent fires once for each row whose write succeeded, since a failure jumps
                ' to the Catch.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                queryCount += dr.itemSalesTaxRefRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")

            End Try
        Next
        ' Save data for table on dictionary by getting the information from the QB Response Data
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList
            If gSupportSubTablesPopulate Then
                If dr.itemSalesTaxRefRetList.Count > 0 Then

                    Try
                        ' Delete All occurrence of the record from the databaset
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Deleting before inserting makes this pass a replace of the group's child
                        ' rows.
                        DeleteChildRecordFromDB("itemsalestaxrefret", dr.ListID)
                        RaiseEvent ChildTableEvent("ItemSalesTaxRef")
                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                        Dim queryChildCount As Long = 0
                        For Each _itemSalesTaxRefRet As ItemSalesTaxRefRet In dr.itemSalesTaxRefRetList

                            queryChildCount += 1
                            RaiseEvent ChildRecordEvent(queryChildCount, queryCount)

                            sqlColumnString = ""
                            sqlValueString = ""
                            sqlUpdateString = "INSERT INTO itemsalestaxrefret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _itemSalesTaxRefRet.ItemSalesTaxRef_ListID)
                                    sqlColumnString = sqlColumnString & "ItemSalesTaxRef_ListID"
                                    sqlValueString = sqlValueString & "@ItemSalesTaxRef_ListID"
                                End If

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _itemSalesTaxRefRet.ItemSalesTaxRef_FullName)
                                    sqlColumnString = sqlColumnString & ",ItemSalesTaxRef_FullName"
                                    sqlValueString = sqlValueString & ",@ItemSalesTaxRef_FullName"
                                End If

                                If _itemSalesTaxRefRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemSalesTaxRefRet.PARENT_IDKEY)
                                    sqlColumnString = sqlColumnString & ",PARENT_IDKEY"
                                    sqlValueString = sqlValueString & ",@PARENT_IDKEY"
                                End If
                                If _itemSalesTaxRefRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemSalesTaxRefRet.SeqNum.ToString)
                                    sqlColumnString = sqlColumnString & ",SeqNum"
                                    sqlValueString = sqlValueString & ",@SeqNum"
                                End If

                                sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlUpdateString
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' ChildTableEvent is raised with the child table name before the inserts
                        ' and with an empty string after them.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            End If
        Next

        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try


                RaiseEvent StatusEvent("Sending to database: Item")
                ' _____________________________________________________________________________________________
                '   ON MainRecords, if exists, add counter to avoid too many deletes (slow the code) 
                '   On those without too many records, check existence, Delete all occurrence of the record
                '   from the database
                ' _____________________________________________________________________________________________
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' As in the Access writer, the items row is deleted by ListID and inserted again.
                DeleteListRecordFromDB("items", dr.ListID, False)
                sqlColumnString = ""
                sqlValueString = ""
                sqlUpdateString = "INSERT INTO items ( "
                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    If dr.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", dr.ListID)
                        sqlColumnString = sqlColumnString & "ListID"
                        sqlValueString = sqlValueString & "@ListID"
                    End If
                    If dr.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", dr.Name)
                        sqlColumnString = sqlColumnString & ",FullName"
                        sqlValueString = sqlValueString & ",@FullName"
                    End If

                    ' TableName always records this table as the source of the items row.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlColumnString = sqlColumnString & ",TableName"
                    sqlValueString = sqlValueString & ",@TableName"

                    If dr.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        sqlColumnString = sqlColumnString & ",BarCodeValue"
                        sqlValueString = sqlValueString & ",@BarCodeValue"
                    End If
                    If dr.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                        sqlColumnString = sqlColumnString & ",ExternalGUID"
                        sqlValueString = sqlValueString & ",@ExternalGUID"
                    End If
                    sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdateString
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next


    End Sub
    ''' <summary>
    ''' Same three passes as AccessPopulate, through oConnMySQL with MySqlCommand and @
    ''' placeholders.
    ''' </summary>
    Private Sub MySQLServerPopulate(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        '  declare db objects
        Dim sSql As String = ""
        Dim sqlUpdateString As String = ""
        Dim sqlColumnString As String = ""
        Dim sqlValueString As String = ""
        Dim rowCount As Object = 0
        Dim queryCount As Long = 0
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                '_____________________________________________________________________________________________
                '   Validates if the record already exists in the table
                '________________________________________________________________________________________________
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    sSql = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sSql, oConnMySQL)
                    ' When the record's ListID is Nothing, an empty string is passed, so the
                    ' lookup counts rows whose ListID is empty.
                    commandMySQL.Parameters.AddWithValue("@ListID", If(dr.ListID, ""))
                    rowCount = commandMySQL.ExecuteScalar()
                End If


                ' The same update-or-insert choice as in the other writers, with rowCount kept
                ' between rows when the lookup is skipped.
                If rowCount > 0 Then
                    ' This row already exists. update.

                    sqlUpdateString = "UPDATE itemsalestaxgroup Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlUpdateString = sqlUpdateString & "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlUpdateString = sqlUpdateString & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlUpdateString = sqlUpdateString & ",EditSequence=@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlUpdateString = sqlUpdateString & ",Name=@Name"
                        End If
                        ' As in the SQL Server writer, BarCodeValue and ItemDesc are always part
                        ' of the update and become NULL when empty.
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        Else
                            .Parameters.AddWithValue("@BarCodeValue", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",BarCodeValue=@BarCodeValue"
                        If dr.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlUpdateString = sqlUpdateString & ",IsActive=@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sqlUpdateString = sqlUpdateString & ",ItemDesc=@ItemDesc"
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlUpdateString = sqlUpdateString & ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlUpdateString = sqlUpdateString & ",UserData=@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlUpdateString = sqlUpdateString & ",LSData=@LSData"
                            End If
                        End If
                        ' The Replace removes the comma left behind when TimeCreated was empty, as
                        ' in the other writers.
                        sqlUpdateString = sqlUpdateString.Replace("UPDATE itemsalestaxgroup Set ,", "UPDATE itemsalestaxgroup Set ")
                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlUpdateString = sqlUpdateString & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' This row is NOT in the database - insert.
                    sqlColumnString = ""
                    sqlValueString = ""
                    sqlUpdateString = "INSERT INTO itemsalestaxgroup ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If dr.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", dr.ListID)
                            sqlColumnString = sqlColumnString & "ListID"
                            sqlValueString = sqlValueString & "@ListID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlColumnString = sqlColumnString & ",TimeCreated"
                            sqlValueString = sqlValueString & ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlColumnString = sqlColumnString & ",TimeModified"
                            sqlValueString = sqlValueString & ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlColumnString = sqlColumnString & ",EditSequence"
                            sqlValueString = sqlValueString & ",@EditSequence"
                        End If
                        If dr.Name <> "" Then
                            .Parameters.AddWithValue("@Name", dr.Name)
                            sqlColumnString = sqlColumnString & ",Name"
                            sqlValueString = sqlValueString & ",@Name"
                        End If
                        If dr.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                            sqlColumnString = sqlColumnString & ",BarCodeValue"
                            sqlValueString = sqlValueString & ",@BarCodeValue"
                        End If
                        If dr.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dr.IsActive))
                            sqlColumnString = sqlColumnString & ",IsActive"
                            sqlValueString = sqlValueString & ",@IsActive"
                        End If
                        If dr.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", dr.ItemDesc)
                            sqlColumnString = sqlColumnString & ",ItemDesc"
                            sqlValueString = sqlValueString & ",@ItemDesc"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlColumnString = sqlColumnString & ",ExternalGUID"
                            sqlValueString = sqlValueString & ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlColumnString = sqlColumnString & ",UserData"
                            sqlValueString = sqlValueString & ",@UserData"
                        End If
                        If gSetLSDataQBAddedQBUpdated Then
                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",@LSData"
                            End If
                        End If
                        sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress is reported for each written row against gtotalRecord, the total the
                ' calling reader set.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                queryCount += dr.itemSalesTaxRefRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

            End Try
        Next
        ' Save data for table on dictionary by getting the information from the QB Response Data
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList
            If gSupportSubTablesPopulate Then
                If dr.itemSalesTaxRefRetList.Count > 0 Then

                    Try
                        ' Delete All occurrence of the record from the databaset
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The group's child rows are replaced: the old ones are deleted by parent
                        ' ListID and new ones inserted from the reply.
                        DeleteChildRecordFromDB("itemsalestaxrefret", dr.ListID)
                        RaiseEvent ChildTableEvent("ItemSalesTaxRef")
                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                        Dim queryChildCount As Long = 0
                        For Each _itemSalesTaxRefRet As ItemSalesTaxRefRet In dr.itemSalesTaxRefRetList

                            queryChildCount += 1
                            RaiseEvent ChildRecordEvent(queryChildCount, queryCount)

                            sqlColumnString = ""
                            sqlValueString = ""
                            sqlUpdateString = "INSERT INTO itemsalestaxrefret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _itemSalesTaxRefRet.ItemSalesTaxRef_ListID)
                                    sqlColumnString = sqlColumnString & "ItemSalesTaxRef_ListID"
                                    sqlValueString = sqlValueString & "@ItemSalesTaxRef_ListID"
                                End If

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _itemSalesTaxRefRet.ItemSalesTaxRef_FullName)
                                    sqlColumnString = sqlColumnString & ",ItemSalesTaxRef_FullName"
                                    sqlValueString = sqlValueString & ",@ItemSalesTaxRef_FullName"
                                End If

                                If _itemSalesTaxRefRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemSalesTaxRefRet.PARENT_IDKEY)
                                    sqlColumnString = sqlColumnString & ",PARENT_IDKEY"
                                    sqlValueString = sqlValueString & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum is written only when it is not -1; parsed children are
                                ' numbered from 1.
                                If _itemSalesTaxRefRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemSalesTaxRefRet.SeqNum.ToString)
                                    sqlColumnString = sqlColumnString & ",SeqNum"
                                    sqlValueString = sqlValueString & ",@SeqNum"
                                End If

                                sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlUpdateString
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' After each group's children are written, the event is raised again with
                        ' an empty name.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            End If
        Next

        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try


                RaiseEvent StatusEvent("Sending to database: Item")
                ' _____________________________________________________________________________________________
                '   ON MainRecords, if exists, add counter to avoid too many deletes (slow the code) 
                '   On those without too many records, check existence, Delete all occurrence of the record
                '   from the database
                ' _____________________________________________________________________________________________
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The items row is replaced for each group, after the group and child passes are
                ' done.
                DeleteListRecordFromDB("items", dr.ListID, False)
                sqlColumnString = ""
                sqlValueString = ""
                sqlUpdateString = "INSERT INTO items ( "
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()

                    If dr.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", dr.ListID)
                        sqlColumnString = sqlColumnString & "ListID"
                        sqlValueString = sqlValueString & "@ListID"
                    End If
                    If dr.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", dr.Name)
                        sqlColumnString = sqlColumnString & ",FullName"
                        sqlValueString = sqlValueString & ",@FullName"
                    End If

                    ' The TableName column ties the items row to this table.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlColumnString = sqlColumnString & ",TableName"
                    sqlValueString = sqlValueString & ",@TableName"

                    If dr.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", dr.BarCodeValue)
                        sqlColumnString = sqlColumnString & ",BarCodeValue"
                        sqlValueString = sqlValueString & ",@BarCodeValue"
                    End If
                    If dr.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                        sqlColumnString = sqlColumnString & ",ExternalGUID"
                        sqlValueString = sqlValueString & ",@ExternalGUID"
                    End If
                    sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdateString
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next


    End Sub
    ''' <summary>
    ''' Same three passes as the other writers, through oConnOracle with OracleCommand and colon
    ''' placeholders. The managed Oracle provider binds by position unless BindByName is set, so
    ''' parameters are added in the order their placeholders appear. Unlike the other writers, the
    ''' update here sets BarCodeValue and ItemDesc only when non-empty, and IsActive is passed as
    ''' the text the parser read.
    ''' </summary>
    Private Sub OraclePopulate(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        '  declare db objects
        Dim sSql As String = ""
        Dim sqlUpdateString As String = ""
        Dim sqlColumnString As String = ""
        Dim sqlValueString As String = ""
        Dim rowCount As Object = 0
        Dim queryCount As Long = 0
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sqlUpdateString = ""
                RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                '_____________________________________________________________________________________________
                '   Validates if the record already exists in the table
                '________________________________________________________________________________________________
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    ' Oracle placeholders use a colon, and the parameter is named without it.
                    sSql = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sSql, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(dr.ListID, "")))
                    rowCount = commandOracle.ExecuteScalar()
                End If


                ' Update or insert, chosen as in the other writers.
                If rowCount > 0 Then
                    ' This row already exists. update.

                    sqlUpdateString = "UPDATE itemsalestaxgroup Set "
                    commandOracle = New OracleCommand
                    ' The Parameters.Add calls follow the order of the SET clauses, with ListID
                    ' last for the WHERE, which keeps positional binding aligned.
                    With commandOracle
                        .Parameters.Clear()
                        If dr.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            sqlUpdateString = sqlUpdateString & "TimeCreated=:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            sqlUpdateString = sqlUpdateString & ",TimeModified=:TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            sqlUpdateString = sqlUpdateString & ",EditSequence=:EditSequence"
                        End If

                        If dr.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", dr.Name))
                            sqlUpdateString = sqlUpdateString & ",Name=:Name"
                        End If

                        ' An empty BarCodeValue or ItemDesc is left out of the update, so the
                        ' stored value stays.
                        If dr.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", dr.BarCodeValue))
                            sqlUpdateString = sqlUpdateString & ",BarCodeValue=:BarCodeValue"
                        End If

                        If dr.IsActive <> "" Then
                            ' IsActive is sent as the parsed text, not converted to a Boolean as
                            ' in the other writers.
                            .Parameters.Add(New OracleParameter("IsActive", dr.IsActive))
                            sqlUpdateString = sqlUpdateString & ",IsActive=:IsActive"
                        End If

                        If dr.ItemDesc <> "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", dr.ItemDesc))
                            sqlUpdateString = sqlUpdateString & ",ItemDesc=:ItemDesc"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            sqlUpdateString = sqlUpdateString & ",ExternalGUID=:ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            sqlUpdateString = sqlUpdateString & ",UserData=:UserData"
                        End If
                        ' Same LSData rule as the other writers: equal times give "QBAdded" and a
                        ' later modified time gives "QBUpdated".
                        If gSetLSDataQBAddedQBUpdated Then

                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlUpdateString = sqlUpdateString & ",LSData=:LSData"

                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then

                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlUpdateString = sqlUpdateString & ",LSData=:LSData"

                            End If
                        End If

                        ' The Replace drops the leading comma when TimeCreated was empty.
                        sqlUpdateString = sqlUpdateString.Replace("UPDATE itemsalestaxgroup Set ,", "UPDATE itemsalestaxgroup Set ")
                        If dr.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", dr.ListID))
                            sqlUpdateString = sqlUpdateString & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' This row is NOT in the database - insert.
                    sqlColumnString = ""
                    sqlValueString = ""
                    sqlUpdateString = "INSERT INTO itemsalestaxgroup ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' Insert columns, values and parameters are added in the same order, which
                        ' positional binding needs.
                        If dr.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", dr.ListID))
                            sqlColumnString = sqlColumnString & "ListID"
                            sqlValueString = sqlValueString & ":ListID"
                        End If

                        If dr.TimeCreated <> "" Then

                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            sqlColumnString = sqlColumnString & ",TimeCreated"
                            sqlValueString = sqlValueString & ",:TimeCreated"

                        End If

                        If dr.TimeModified <> "" Then

                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            sqlColumnString = sqlColumnString & ",TimeModified"
                            sqlValueString = sqlValueString & ",:TimeModified"


                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            sqlColumnString = sqlColumnString & ",EditSequence"
                            sqlValueString = sqlValueString & ",:EditSequence"

                        End If

                        If dr.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", dr.Name))
                            sqlColumnString = sqlColumnString & ",Name"
                            sqlValueString = sqlValueString & ",:Name"

                        End If

                        If dr.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", dr.BarCodeValue))
                            sqlColumnString = sqlColumnString & ",BarCodeValue"
                            sqlValueString = sqlValueString & ",:BarCodeValue"

                        End If

                        If dr.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", dr.IsActive))
                            sqlColumnString = sqlColumnString & ",IsActive"
                            sqlValueString = sqlValueString & ",:IsActive"

                        End If

                        If dr.ItemDesc <> "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", dr.ItemDesc))
                            sqlColumnString = sqlColumnString & ",ItemDesc"
                            sqlValueString = sqlValueString & ",:ItemDesc"

                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            sqlColumnString = sqlColumnString & ",ExternalGUID"
                            sqlValueString = sqlValueString & ",:ExternalGUID"

                        End If

                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            sqlColumnString = sqlColumnString & ",UserData"
                            sqlValueString = sqlValueString & ",:UserData"

                        End If

                        If gSetLSDataQBAddedQBUpdated Then

                            If Date.Parse(dr.TimeCreated) = Date.Parse(dr.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",:LSData"

                            ElseIf Date.Parse(dr.TimeCreated) < Date.Parse(dr.TimeModified) Then

                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlColumnString = sqlColumnString & ",LSData"
                                sqlValueString = sqlValueString & ",:LSData"

                            End If

                        End If
                        ' Example: a record with only ListID, Name and IsActive gives "INSERT INTO
                        ' itemsalestaxgroup ( ListID,Name,IsActive ) VALUES (
                        ' :ListID,:Name,:IsActive )".
                        sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdateString
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress is reported for each written row against gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                queryCount += dr.itemSalesTaxRefRetList.Count

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")

            End Try
        Next
        ' Save data for table on dictionary by getting the information from the QB Response Data
        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList
            If gSupportSubTablesPopulate Then
                If dr.itemSalesTaxRefRetList.Count > 0 Then

                    Try
                        ' Delete All occurrence of the record from the databaset
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The child rows for the group are deleted and then inserted again.
                        DeleteChildRecordFromDB("itemsalestaxrefret", dr.ListID)
                        RaiseEvent ChildTableEvent("ItemSalesTaxRef")
                        RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")
                        Dim queryChildCount As Long = 0
                        For Each _itemSalesTaxRefRet As ItemSalesTaxRefRet In dr.itemSalesTaxRefRetList

                            queryChildCount += 1
                            RaiseEvent ChildRecordEvent(queryChildCount, queryCount)

                            sqlColumnString = ""
                            sqlValueString = ""

                            sqlUpdateString = "INSERT INTO itemsalestaxrefret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' Child parameters are added in column order, so their positions
                                ' match the placeholders.
                                If _itemSalesTaxRefRet.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", _itemSalesTaxRefRet.ItemSalesTaxRef_ListID))
                                    sqlColumnString = sqlColumnString & "ItemSalesTaxRef_ListID"
                                    sqlValueString = sqlValueString & ":ItemSalesTaxRef_ListID"
                                End If

                                If _itemSalesTaxRefRet.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", _itemSalesTaxRefRet.ItemSalesTaxRef_FullName))
                                    sqlColumnString = sqlColumnString & ",ItemSalesTaxRef_FullName"
                                    sqlValueString = sqlValueString & ",:ItemSalesTaxRef_FullName"
                                End If

                                If _itemSalesTaxRefRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", _itemSalesTaxRefRet.PARENT_IDKEY))
                                    sqlColumnString = sqlColumnString & ",PARENT_IDKEY"
                                    sqlValueString = sqlValueString & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum is passed as text, as in the other writers.
                                If _itemSalesTaxRefRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", _itemSalesTaxRefRet.SeqNum.ToString))
                                    sqlColumnString = sqlColumnString & ",SeqNum"
                                    sqlValueString = sqlValueString & ",:SeqNum"
                                End If

                                sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlUpdateString
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            End If
        Next

        For Each dr As ItemSalesTaxGroup In _itemSalesTaxGroupList

            Try


                RaiseEvent StatusEvent("Sending to database: Item")
                ' _____________________________________________________________________________________________
                '   ON MainRecords, if exists, add counter to avoid too many deletes (slow the code) 
                '   On those without too many records, check existence, Delete all occurrence of the record
                '   from the database
                ' _____________________________________________________________________________________________
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The items row is replaced for each group.
                DeleteListRecordFromDB("items", dr.ListID, False)
                sqlColumnString = ""
                sqlValueString = ""
                sqlUpdateString = "INSERT INTO items ( "
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()

                    If dr.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", dr.ListID))
                        sqlColumnString = sqlColumnString & "ListID"
                        sqlValueString = sqlValueString & ":ListID"

                    End If

                    If dr.Name <> "" Then
                        .Parameters.Add(New OracleParameter("FullName", dr.Name))
                        sqlColumnString = sqlColumnString & ",FullName"
                        sqlValueString = sqlValueString & ",:FullName"

                    End If

                    ' TableName is always set, whatever else is empty.
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    sqlColumnString = sqlColumnString & ",TableName"
                    sqlValueString = sqlValueString & ",:TableName"

                    If dr.BarCodeValue <> "" Then
                        .Parameters.Add(New OracleParameter("BarCodeValue", dr.BarCodeValue))
                        sqlColumnString = sqlColumnString & ",BarCodeValue"
                        sqlValueString = sqlValueString & ",:BarCodeValue"
                    End If

                    If dr.ExternalGUID <> "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                        sqlColumnString = sqlColumnString & ",ExternalGUID"
                        sqlValueString = sqlValueString & ",:ExternalGUID"
                    End If
                    sqlUpdateString = sqlUpdateString & sqlColumnString & " ) VALUES ( " & sqlValueString & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sqlUpdateString
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & dr.ListID & ". " & sqlUpdateString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next


    End Sub
    ''' <summary>
    ''' Parses one XML reply into ItemSalesTaxGroup objects added to the given list. The text is
    ''' _Response when given and gResponse otherwise. _AddRs or _ModRs selects the AddRs or ModRs
    ''' response element, and the default is QueryRs. Records are added only when such an element
    ''' exists and gStatusCode reads as zero or more. Parse errors are logged and recorded, and
    ''' records already added stay in the list.
    ''' </summary>
    Private Sub WalkItemSalesTaxGroupQueryRs(_itemSalesTaxGroupList As List(Of ItemSalesTaxGroup), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            ' A cancel returns before anything is parsed, leaving the list as it was.
            If gCancel = True Then Exit Sub

            '   Walks the XML data returned from QuickBooks, for ItemSalesTaxGroup.
            Dim ItemSalesTaxGroupQueryRsList As Xml.XmlNodeList
            Dim xmlDoc As New Xml.XmlDocument
            ' An empty _Response falls back to gResponse, so callers that have just made a request
            ' can omit it. LoadXml throws on empty or malformed text, which the Catch logs.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            ' Get list of the ItemSalesTaxGroup return nodes
            If _AddRs Then
                ' _AddRs wins if both flags are set, because it is tested first.
                ItemSalesTaxGroupQueryRsList = xmlDoc.GetElementsByTagName("ItemSalesTaxGroupAddRs")
            ElseIf _ModRs Then
                ItemSalesTaxGroupQueryRsList = xmlDoc.GetElementsByTagName("ItemSalesTaxGroupModRs")
            Else
                ItemSalesTaxGroupQueryRsList = xmlDoc.GetElementsByTagName("ItemSalesTaxGroupQueryRs")
            End If

            ' Only the first response element is kept, in the shared gResponseNode, which stays
            ' set after this call.
            If ItemSalesTaxGroupQueryRsList.Count > 0 Then
                ' validate status if there are something to retrieve 
                gResponseNode = ItemSalesTaxGroupQueryRsList.Item(0)

                ' gStatusCode must be numeric text, or Convert.ToInt32 throws. Any code of zero or
                ' more is accepted, so a ModRs with status 3200 is still parsed, which ModRecords
                ' relies on to read the new EditSequence. A "-1" yields no records.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Pass all ItemSalesTaxGroupRet nodes to walker
                    Dim ItemSalesTaxGroupRetNodeList As Xml.XmlNodeList = gResponseNode.SelectNodes("//ItemSalesTaxGroupRet")
                    Dim r As Integer
                    ' The XPath above starts with //, so it matches Ret nodes anywhere in the
                    ' document, not only under gResponseNode.
                    For r = 0 To ItemSalesTaxGroupRetNodeList.Count - 1
                        ' A cancel during the walk leaves the records parsed so far in the list.
                        If gCancel Then Exit Sub
                        Dim ItemSalesTaxGroupRet As Xml.XmlNode = ItemSalesTaxGroupRetNodeList.Item(r)
                        '   For each node, pass to walker
                        WalkItemSalesTaxGroupRet(ItemSalesTaxGroupRet, _itemSalesTaxGroupList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemSalesTaxGroup Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxGroupQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one ItemSalesTaxGroup from a Ret node and adds it to the list. Each field is read
    ''' only when its child element exists, so missing elements keep the object's defaults. One
    ''' ItemSalesTaxRefRet is added per ItemSalesTaxRef node. An exception skips the whole record:
    ''' it is logged and recorded, and nothing is added.
    ''' </summary>
    Private Sub WalkItemSalesTaxGroupRet(ByVal ItemSalesTaxGroupRet As Xml.XmlNode, _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Try
            If gCancel = True Then Exit Sub
            ' A Nothing node adds nothing.
            If ItemSalesTaxGroupRet Is Nothing Then Exit Sub

            Dim tempItemSalesTaxGroup As New ItemSalesTaxGroup
            With tempItemSalesTaxGroup
                ' For each item node, pass values to respective class objects
                If ItemSalesTaxGroupRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    ' ListID is read before the children because the child rows below copy it into
                    ' PARENT_IDKEY.
                    .ListID = ItemSalesTaxGroupRet.SelectSingleNode("./ListID").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Times are converted from QuickBooks text into the form the writers later
                    ' pass to Convert.ToDateTime and Date.Parse.
                    .TimeCreated = DateTimeFromQBToDB(ItemSalesTaxGroupRet.SelectSingleNode("./TimeCreated").InnerText)

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(ItemSalesTaxGroupRet.SelectSingleNode("./TimeModified").InnerText)

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = ItemSalesTaxGroupRet.SelectSingleNode("./EditSequence").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = ItemSalesTaxGroupRet.SelectSingleNode("./Name").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then
                    .BarCodeValue = ItemSalesTaxGroupRet.SelectSingleNode("./BarCodeValue").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    ' IsActive is kept as text here, and the writers convert it.
                    .IsActive = ItemSalesTaxGroupRet.SelectSingleNode("./IsActive").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./ItemDesc") IsNot Nothing Then
                    .ItemDesc = ItemSalesTaxGroupRet.SelectSingleNode("./ItemDesc").InnerText

                End If

                If ItemSalesTaxGroupRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    .ExternalGUID = ItemSalesTaxGroupRet.SelectSingleNode("./ExternalGUID").InnerText

                End If

                ' With no ItemSalesTaxRef nodes the loop runs zero times and the group has no
                ' children. The writers then leave its stored child rows alone.
                Dim additional_NodeList As Xml.XmlNodeList = ItemSalesTaxGroupRet.SelectNodes("./ItemSalesTaxRef")
                If additional_NodeList IsNot Nothing Then

                    Dim r As Integer = 0
                    Dim itemSalesTaxRefRetTemp As New ItemSalesTaxRefRet

                    ' A new child object for each node keeps each entry separate in the list.
                    For r = 0 To additional_NodeList.Count - 1
                        itemSalesTaxRefRetTemp = New ItemSalesTaxRefRet

                        Dim itemSalesTaxRefNode As Xml.XmlNode = additional_NodeList.Item(r)
                        With itemSalesTaxRefRetTemp

                            If itemSalesTaxRefNode.SelectSingleNode("./ListID") IsNot Nothing Then
                                .ItemSalesTaxRef_ListID = itemSalesTaxRefNode.SelectSingleNode("./ListID").InnerText

                            End If

                            If itemSalesTaxRefNode.SelectSingleNode("./FullName") IsNot Nothing Then
                                .ItemSalesTaxRef_FullName = itemSalesTaxRefNode.SelectSingleNode("./FullName").InnerText

                            End If

                        End With
                        ' PARENT_IDKEY links the child row to its group through the group's
                        ' ListID. If the Ret node had no ListID, this is whatever the group object
                        ' holds by default.
                        itemSalesTaxRefRetTemp.PARENT_IDKEY = tempItemSalesTaxGroup.ListID
                        ' SeqNum follows node order starting at 1. Example: the third
                        ' ItemSalesTaxRef node gets SeqNum 3.
                        itemSalesTaxRefRetTemp.SeqNum = r + 1
                        tempItemSalesTaxGroup.itemSalesTaxRefRetList.Add(itemSalesTaxRefRetTemp)
                    Next
                End If
            End With

            ' The record is added only after its fields and children are set, so a failure above
            ' leaves no partial record in the list.
            _itemSalesTaxGroupList.Add(tempItemSalesTaxGroup)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkItemSalesTaxGroupRet", ex.Message, "")

        End Try
    End Sub
End Class
