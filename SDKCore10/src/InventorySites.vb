Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKCore10.GlobalVariable
Imports Enumerations

''' <summary>
''' Syncs the inventorysite table with QuickBooks inventory sites in both directions. It loads
''' or refreshes sites into Access, SQL Server, MySQL or Oracle, sends rows marked add, update
''' or refresh back to QuickBooks, and reports status, progress and cancellation through events.
''' </summary>
Public Class InventorySites
    'define table list and attributes
    Public inventorySiteList As List(Of InventorySite)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests and error records. TableNameDB is
    ''' the table name passed to the database helpers. The SQL text in the populate routines
    ''' spells inventorysite literally, so a rename must change both.
    ''' </summary>
    Public Const TableNameQB As String = "InventorySite"
    Public Const TableNameDB As String = "inventorysite"
    ''' <summary>
    ''' EnumTableName goes together with TableNameQB into the QuickBooks requests in this class. The
    ''' deleted-list request in HandlesDeletedListFromQB spells the same enumeration value out
    ''' literally instead of reading this constant, so a change here has to be made there as well.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.InventorySite
    ''' <summary>
    ''' InsertAllows and UpdateAllows match the two sending branches of UpdateQB. Rows marked add go
    ''' to AddRecords and rows marked update go to ModRecords. Each builds its own request, sends it
    ''' to QuickBooks, and then writes the result back to the table.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    ''' <summary>
    ''' DeleteAllows is False, and no routine in this class sends a delete to QuickBooks. Deletions
    ''' only travel from QuickBooks into the table, through HandlesDeletedListFromQB during a
    ''' refresh, and then only when one of the two global delete options is set.
    ''' </summary>
    Public Const DeleteAllows As Boolean = False
    ''' <summary>
    ''' Populate asks for the whole site list with a single SendRequestToQB call and writes every
    ''' site in the answer. It does not request sites in pages or batches, which fits FullPopulate
    ''' being True.
    ''' </summary>
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' RefreshAllows goes with RefreshFromQB. That method first handles sites deleted in
    ''' QuickBooks, then asks only for sites changed since the saved refresh timestamp, and writes
    ''' those through the same populate routines Populate uses.
    ''' </summary>
    Public Const RefreshAllows As Boolean = True

    Public Sub New()
        ' The list starts empty rather than Nothing, so the provider routines can loop over it
        ' even before any run has filled it. Each public entry point and each rewrite path
        ' replaces this field with a new list before using it.
        inventorySiteList = New List(Of InventorySite)
    End Sub

    'create event
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Progress is raised as a running count against a total, for example 3 of 10 records sent.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent carries no arguments, so a listener learns that work stopped but not at which
    ''' step. Each raise in this class is immediately followed by a Return or an Exit Sub, so
    ''' nothing more is written by the method that raised it.
    ''' </summary>
    Public Event CancelEvent()


    ''' <summary>
    ''' Loads every site from QuickBooks into the table. In del mode it first empties or
    ''' recreates the table, then opens the connection and writes each site. It returns False on
    ''' cancel, no response, status -1, no connection or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating InventorySite Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating InventorySite Table.")
            ' gRecordSent is the running count the provider routines pass to RecordEvent. It is
            ' zeroed at the start so that a second Populate in the same session does not report
            ' numbers above its own total, such as 12 of 10.
            gRecordSent = 0
            ' WalkInventorySiteQueryRs appends to the list it is given and never clears it. A
            ' fresh list is therefore needed here, or sites parsed in an earlier run would be
            ' written to the table a second time.
            inventorySiteList = New List(Of InventorySite)

            'Query the table stored in Quickbooks
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is checked before and after the QuickBooks query, so a cancel pressed
            ' while the query runs is honoured before anything is written.
            If gCancel Then
                ' Returning before the request means gResponse and the status globals still hold
                ' whatever the previous call left in them. Callers should rely only on the False
                ' result and not on those globals.
                RaiseEvent CancelEvent()
                Return False
            Else
                ' The call's outcome is not returned here. It is picked up afterwards through
                ' gResponse, which is tested for emptiness next, and through the status values
                ' that GetAttributes reads after that test.
                SendRequestToQB(TableNameQB, EnumTableName)
            End If
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check for error or no data response
            If gResponse = "" Then
                ' An empty gResponse leaves nothing to parse, so gStatusMessage is the only
                ' explanation that can be logged. This path makes no NewError record and does not
                ' touch the table or the populate timestamp.
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'Get the attributes from the response xml
            GetAttributes(TableNameQB)
            ' Status -1 is treated as a failed request and stops the run; only status 0 goes
            ' on to write records.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' TracePopulateSave runs before parsing and writing, so the timestamp is recorded
            ' even if the run is cancelled or a record fails afterwards.
            If gStatusCode = "0" Then
                'Creates a timestamp in the DB TableList
                TracePopulateSave(TableNameQB, "")
                'Save response xml into List
                WalkInventorySiteQueryRs(inventorySiteList)
                'Send the response to the database if cancel wasn't pressed
                RaiseEvent StatusEvent("Sending records to database")
                ' Cancelling here stops before the del-mode reset and before any write. The table
                ' keeps all its rows, although the populate timestamp saved just above has already
                ' moved on.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Send records to database
                gtotalRecord = inventorySiteList.Count
                ' Zeroing gRecordSent again right before the write keeps the count limited to this
                ' write pass. Nothing between the first reset and here increments it.
                gRecordSent = 0
                ' In del mode, when the table has no records, it is either recreated from
                ' scratch or emptied, depending on gCreateTablesFromScratch. In any other mode
                ' the rows are kept and records are matched on ListID.
                If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                    ' The table is rebuilt before OpenDatabaseConnection runs below, and the
                    ' helper receives gConnectionString and the schema's DbType. Its work
                    ' therefore does not depend on the connection objects the provider routines
                    ' later write through.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                Else
                    ' This inner test repeats the del and empty-table conditions. With
                    ' gTableHasRecords True, neither recreating nor emptying happens even in del
                    ' mode, and the ListID lookup in the provider routines then decides between
                    ' UPDATE and INSERT for each site.
                    If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                End If
                ' The connection is opened only after the reset above. Without it, none of the
                ' populate routines can write, so the run is treated as cancelled.
                If Not (OpenDatabaseConnection()) Then
                    glog.LogEntry(gError, "Error Populating InventorySite Table. NO database connection.", gMyName, False)
                    ' A missing connection raises CancelEvent as well as being logged. Listeners
                    ' therefore see it the same way as a user cancel, and the parsed sites are
                    ' dropped without being written.
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The provider routines catch errors record by record, and SendResponseToDatabase
                ' catches anything else. No write failure can reach this method's catch, so the
                ' Return True below follows even when every row failed.
                SendResponseToDatabase()
                ' True here means the write pass ran, not that every row was stored. Per-record
                ' failures appear only in the log and in NewError records made by the provider
                ' routines.
                Return True
            Else
                ' The message is compared exactly. A no-match answer or a disabled feature is
                ' logged as info, and Populate still returns True so the caller can move on.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                    ' The message includes gStatusMessage, so the log still shows which of the two
                    ' accepted answers, the no-match text or the disabled-feature text, produced
                    ' this info entry.
                    glog.LogEntry(gInfo, "InventorySite is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return True
                End If
                glog.LogEntry(gWarning, "Could not populate InventorySite Table. " & gStatusMessage, gMyName, False)
                ' Any other non-zero status is only a warning here and also returns True. Only
                ' an empty response, status -1 or an exception return False.
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating InventorySite Table. " & ex.Message, gMyName, False)
            ' NewError receives an empty key because this failure belongs to the run as a whole
            ' and not to one record. The step name Populating tells it apart from refresh and
            ' update failures.
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches sites changed since the last run, after first handling sites deleted in
    ''' QuickBooks. Anything other than status 0 returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing InventorySite Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing InventorySite Table.")
            ' RefreshFromQB writes through the same provider routines as Populate, which raise
            ' gRecordSent against gtotalRecord. It must start at zero here too, or refresh
            ' progress would continue from the previous run's count.
            gRecordSent = 0
            inventorySiteList = New List(Of InventorySite)
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This is the only cancel check before both QuickBooks calls. A cancel pressed while
            ' deleted sites are being handled is noticed only after the changed-sites query has
            ' also run and returned.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted sites are handled before the changed-records query. Errors in that step
            ' are logged and swallowed inside it, so the refresh still runs.
            HandlesDeletedListFromQB()

            'Query the table stored in Quickbooks
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            ' The status event is raised whether or not the query produced an answer. The
            ' empty-response and status checks that follow decide whether anything is written.
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                ' This check comes before TraceRefreshSave. A cancel here leaves the refresh
                ' timestamp unchanged, so the next refresh asks for the same period again and no
                ' changes are lost.
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check for error or no data response
            If gResponse = "" Then
                ' As in Populate, an empty answer is logged with gStatusMessage and returns at
                ' once. Neither the table nor the refresh timestamp is touched, although any
                ' deleted-site handling above has already taken effect.
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'Get the attributes from the response xml
            GetAttributes(TableNameQB)
            ' Status -1 stops the refresh before the timestamp is saved, so the next refresh
            ' still covers the same period.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Only status 0 writes records. Each case below logs its own message and returns
            ' False.
            If gStatusCode = "0" Then
                'Creates a timestamp in the DB TableList
                TraceRefreshSave(TableNameQB)
                'Save response xml into List
                WalkInventorySiteQueryRs(inventorySiteList)
                'Send the response to the database if cancel wasn't pressed
                RaiseEvent StatusEvent("Sending records to database")
                ' A cancel here comes after TraceRefreshSave, so the refresh timestamp has already
                ' moved on although none of the changed sites was written. The next refresh will
                ' not ask for them again.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Send records to database
                gtotalRecord = inventorySiteList.Count
                gRecordSent = 0
                ' Unlike Populate, this path has no del-mode reset and no OpenDatabaseConnection
                ' call. The provider routine writes through whatever connection object it finds,
                ' and the ListID lookup turns each changed site into an UPDATE or an INSERT.
                SendResponseToDatabase()
                ' A refresh reports True only on status 0. This is stricter than Populate, where
                ' any other non-zero status apart from -1 also returns True.
                Return True
            Else
                ' During a refresh, a no-match answer is logged as nothing having changed
                ' since the last run, yet it still returns False like the error cases.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    ' This branch logs and then falls through to the shared Return False after the
                    ' If block instead of returning on its own. A caller cannot tell a quiet
                    ' period from a failed refresh by the return value alone.
                    glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Else
                    ' This text carries the table name as a prefix and is matched separately from
                    ' the plain no-match text above. Because both tests are exact comparisons, at
                    ' most one of them can succeed for a given message.
                    If gStatusMessage = "InventorySite table. A query request did not find a matching object in QuickBooks" Then
                        glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                        Return False
                    Else
                        ' A disabled feature is a warning here. Populate logs the same answer at
                        ' info level and returns True, so the two entry points report this case
                        ' differently.
                        If gStatusMessage.Contains("This feature is not enabled") Then
                            glog.LogEntry(gWarning, "Could not refresh InventorySite Table. " & gStatusMessage, gMyName, False)
                            Return False
                        Else
                            ' Any other non-zero status is logged as an error without a NewError
                            ' record and ends in the shared Return False below.
                            glog.LogEntry(gError, "Error Refreshing InventorySite table. " & gStatusMessage, gMyName, False)
                        End If
                    End If
                End If
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing InventorySite table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted sites. Depending on two global options, it removes them from
    ''' the table, records them in ListDeleted, or both. Errors are logged and not passed on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            ' The literal qbTableName.InventorySite is the same value as EnumTableName, and
            ' TableNameQB names the object whose deleted entries are requested.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.InventorySite)
            ' The gStatusCode test just below reads what this call sets for the deleted-list
            ' answer. RefreshFromQB later calls GetAttributes again after its own query before
            ' testing any status.
            GetAttributesListDeleted()
            ' Any status other than 0, for example an empty deleted list, skips both the
            ' removal and the recording.
            If gStatusCode = "0" Then
                ' Both loops below go over gListDeletedRetList after this walk has run. Neither
                ' loop reads the response XML itself, so the walk is the only place where the
                ' deleted entries are parsed.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' _result is declared once, before the loop. Each call therefore receives
                    ' whatever value the previous iteration left in it, and it starts at True for
                    ' the first ListID.
                    Dim _result As Boolean = True
                    ' Each ListID that QuickBooks reports as deleted is removed from the
                    ' table. The info entry is written only when _result is True after the
                    ' call.
                    For Each _listDeletedData As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, _listDeletedData.ListID, _result)
                        If _result Then
                            ' PrintData supplies the whole log text, and the entry is filed under
                            ' the source name ListDeleted instead of gMyName. Deleted-site entries
                            ' can therefore be found apart from the table's other log lines.
                            glog.LogEntry(gInfo, _listDeletedData.PrintData, "ListDeleted", False)
                        End If
                    Next
                End If
                ' This runs independently of the delete option above, so with both options set
                ' a deleted site is removed from the table and also recorded in ListDeleted.
                If gSendDeletedRecordsToDatabase Then
                    ' The recording loop does not look at the delete results above. It inserts one
                    ' ListDeleted entry for every reported deletion, including ListIDs that never
                    ' existed in the local table.
                    For Each _listDeletedData As ListDeletedRet In gListDeletedRetList
                        'insert deleted record to database table ListDeleted
                        SendListDeletedRecordsToDatabase(_listDeletedData)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB InventorySite table. " & ex.Message, gMyName, False)
            ' The key passed to NewError is empty because the failure can belong to the whole
            ' deleted-list request and not to one ListID. The step name HandlesDeletedListFromQB
            ' identifies where it happened.
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads rows marked refresh, update or add from the database and handles each one against
    ''' QuickBooks. It returns True once the loop finishes, even when individual records failed.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. InventorySite table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. InventorySite table.")
            ' gRecordSent moves only inside the provider routines. UpdateQB reaches them through
            ' the refresh path and the rewrite-after-send paths. Adds and modifies report their
            ' own progress through gRecordAdded and gRecordUpdated.
            gRecordSent = 0
            'Update the records to Quickbooks
            Dim _requestID As Integer = 1
            ' The request and response lists start fresh on each run and receive one pair per
            ' record sent or rejected, keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' The list is rebuilt from the database, so UpdateQB acts only on the rows the three
            ' queries below return. It never acts on sites left in this field by an earlier
            ' Populate or refresh.
            inventorySiteList = New List(Of InventorySite)
            ' When a query helper returns Nothing, that group is skipped without an error, and the
            ' remaining groups are still loaded and sent.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' The list is filled in a fixed order: rows marked for refresh first, then rows to
            ' update, then rows to add. This is the order in which the loop below sends them.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempInventorySite As New InventorySite
                    ' The dispatch loop below depends on SetDataFromDB to fill Operation, ListID
                    ' and UserData on each object. An object whose Operation matches none of add,
                    ' update or refresh is passed over without a message.
                    _tempInventorySite.SetDataFromDB(dataReaderObject)
                    inventorySiteList.Add(_tempInventorySite)
                Loop
                ' dataReaderObject is reused for each query, so each reader is closed before
                ' the next query replaces it.
                dataReaderObject.Close()
            End If
            'Get Items that are added or updated
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' The second group holds the rows to update. They are appended after the refresh rows,
            ' so in this run they are sent to QuickBooks after every refresh has been done.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    'Parse the database data to the object
                    Dim _tempInventorySite As New InventorySite
                    _tempInventorySite.SetDataFromDB(dataReaderObject)
                    inventorySiteList.Add(_tempInventorySite)
                Loop
                ' Without this Close, the reader would be replaced by the next query while still
                ' open, and it could no longer be reached to close it.
                dataReaderObject.Close()
            End If
            'Get Items to be added
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' Rows to add come last, so new sites reach QuickBooks only after every refresh and
            ' update in the same run.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    'Parse the database data to the object
                    Dim _tempInventorySite As New InventorySite
                    _tempInventorySite.SetDataFromDB(dataReaderObject)
                    inventorySiteList.Add(_tempInventorySite)
                Loop
                ' This Close leaves dataReaderObject closed before the dispatch loop starts. That
                ' loop makes further database calls of its own.
                dataReaderObject.Close()
            End If
            ' Cancelling here leaves every loaded record unsent and returns False before any
            ' request is made.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These table totals are the second argument of RecordEvent in AddRecords and
            ' ModRecords, paired with the running gRecordAdded and gRecordUpdated.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' For Each reads inventorySiteList only once, when the loop starts. The helpers
            ' below replace that field with a one-record list so SendResponseToDatabase can
            ' write it, and this does not change which records the loop visits.
            For Each _tempInventorySite As InventorySite In inventorySiteList
                ' This inner Try keeps one failing record from ending the loop. The outer Try
                ' catches only failures while loading rows, reading the table totals or saving the
                ' update timestamp.
                Try
                    ' The helpers read gIDKEYUpdating and gUserData instead of parameters, so
                    ' both must be set before each dispatch.
                    gIDKEYUpdating = _tempInventorySite.ListID
                    ' gUserData carries this row's UserData into the rewrite paths. After parsing
                    ' QuickBooks' answer, they copy it onto the new site so the column is written
                    ' back unchanged.
                    gUserData = _tempInventorySite.UserData
                    ' These are separate If tests on one Operation value, so at most one
                    ' branch runs. Any other value is skipped but still uses up a request ID.
                    If _tempInventorySite.Operation = "add" Then
                        'Check for things to add to QB
                        AddRecords(_tempInventorySite, _requestID)
                    End If
                    If _tempInventorySite.Operation = "update" Then
                        'Check for things to mod to QB
                        ModRecords(_tempInventorySite, _requestID)
                    End If
                    ' RefreshRecords takes no request ID, yet the counter still rises after it.
                    ' Request IDs therefore skip one number for every refresh row that comes
                    ' before an add or update.
                    If _tempInventorySite.Operation = "refresh" Then
                        'Check for things to refresh from QB
                        RefreshRecords(_tempInventorySite)
                    End If
                    ' The request ID goes up on both the success path and the catch path, so
                    ' each record gets its own ID. For example, three records get 1, 2 and 3
                    ' even if the second one throws.
                    _requestID += 1
                Catch ex As Exception
                    _requestID += 1
                    ' The message uses the object's ListID, while NewError below uses
                    ' gIDKEYUpdating. Both hold the same value once the assignment at the top of
                    ' the Try has run.
                    glog.LogEntry(gError, "Error Updating QuickBooks InventorySite table. ListID:" + _tempInventorySite.ListID + ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                End Try
            Next
            'Creates a timestamp in the DB TableList
            TraceUpdateSave(TableNameQB)
            ' If gCancel is set during the loop, each remaining add, update or refresh row enters
            ' its handler, raises CancelEvent and exits. CancelEvent can then fire once per
            ' remaining row, and UpdateQB still returns True and saves the update timestamp.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks InventorySite table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requeries one site by gIDKEYUpdating and writes the answer back to its row. On success
    ''' the row's operation field is set to Refreshed.
    ''' </summary>
    Private Sub RefreshRecords(_tempInventorySite As InventorySite)
        Try
            ' The status text is raised before the cancel check, so listeners see it even for a
            ' record that is then skipped.
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                ' Exit Sub returns to UpdateQB's loop. The loop moves on to the next record, which
                ' meets the same check if gCancel is still set.
                Exit Sub
            Else
                ' gIDKEYUpdating is set in UpdateQB just before this call and is the only key
                ' used for the requery.
                SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
                ' The status globals are read again for this single-record answer. This replaces
                ' the values left by the previous record in the loop before the severity test
                ' below uses them.
                GetAttributes(TableNameQB)
                ' Success needs both a severity other than Error and a non-empty response;
                ' otherwise the record is logged as failed.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' The class field is swapped for a new one-site list because
                    ' SendResponseToDatabase and the provider routines read that field and take no
                    ' parameter. The rows UpdateQB loaded are not affected, since its loop already
                    ' holds its own reference.
                    inventorySiteList = New List(Of InventorySite)
                    ' With neither flag set, the walk reads the InventorySiteQueryRs tag, which is
                    ' the answer to a query by ListID. The answer is passed explicitly, although
                    ' it is the same text as gResponse.
                    WalkInventorySiteQueryRs(inventorySiteList, gResponse)
                    ' The parser never fills UserData, so the value read from the database row
                    ' (gUserData, set in UpdateQB) is put back before writing. Without it, the
                    ' UPDATE would leave UserData out and an INSERT would omit the column.
                    inventorySiteList.First.UserData = gUserData
                    ' The provider routine chooses UPDATE or INSERT by ListID, so a row that still
                    ' exists is overwritten in place with QuickBooks' current values.
                    SendResponseToDatabase()
                    ' Every call site here assigns gOperationResult and then calls
                    ' SetOperationFieldListID, which takes no result argument. Keep that order
                    ' when editing these branches, or the row may be marked with a stale value
                    ' from an earlier record.
                    gOperationResult = "Refreshed"
                    ' The ListID comes from the parsed site. For a query by ListID it is the same
                    ' key as gIDKEYUpdating, so the row that was asked for is the row that gets
                    ' marked.
                    SetOperationFieldListID(TableNameDB, inventorySiteList.First.ListID)
                    RaiseEvent StatusEvent("Record refreshed on the database...")
                Else
                    ' A no-match answer gets a warning here and is still logged as an error
                    ' below.
                    If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                        ' For a missing site this warning and the error just below both go to the
                        ' log, so one missing site produces two entries.
                        glog.LogEntry(gWarning, "InventorySite is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    End If
                    glog.LogEntry(gError, "Error Refreshing database InventorySite Table. " & gStatusMessage, gMyName, False)
                    ' The NewError key is gIDKEYUpdating, which ties the failure to the row that
                    ' was asked for. The row's operation field is not changed on this path.
                    NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. InventorySite table. ListID:" + _tempInventorySite.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one new site to QuickBooks under the given request ID. It logs both the request
    ''' and the response, and either rewrites the row from the response or just marks its
    ''' operation field.
    ''' </summary>
    Private Sub AddRecords(_tempInventorySite As InventorySite, _requestID As Integer)
        Try
            Dim _statusMessage As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            Else
                _statusMessage = ""
                ' CheckBeforeSend_AddRq returns an empty string when the record may be sent.
                ' Any other text is the reason it was held back, and nothing reaches
                ' QuickBooks.
                _statusMessage = _tempInventorySite.CheckBeforeSend_AddRq()
                If _statusMessage = "" Then
                    ' The header is opened with this record's _requestID. Each request in a run
                    ' therefore carries a distinct ID, counted in the order UpdateQB visits the
                    ' records.
                    BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                    ' BuildXml_AddRq adds the site to the request under the header just opened. An
                    ' empty return means the body is complete; any other text is the reason it
                    ' could not be built, and nothing is sent.
                    _statusMessage = _tempInventorySite.BuildXml_AddRq()
                    If _statusMessage = "" Then
                        ' Header, body and footer must be built in this order before
                        ' NewSendRequest runs, because the footer closes what the header opened.
                        BuildXmlTableFooterAddRq(TableNameQB)
                        'append closing tags
                        gResponse = gXmlBuilder.NewSendRequest
                        ' GetAttributesFromAddRs sets the status globals that are tested next,
                        ' namely gResponseQBError, gStatusSeverity and gStatusMessage.
                        GetAttributesFromAddRs(TableNameQB)
                        ' A QuickBooks error text overrides the severity. On success,
                        ' gOperationResult is later replaced with Added or Updated.
                        If gResponseQBError <> "" Then
                            gOperationResult = "Error"
                        Else
                            gOperationResult = gStatusSeverity
                        End If
                        ' The request is stored under the row's local ListID even when QuickBooks
                        ' assigns a different one. The request and response lists therefore stay
                        ' keyed by the value the database held before the send.
                        gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gResponse))
                        ' Only adds QuickBooks accepts are counted, so progress runs over
                        ' successes.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            gRecordAdded += 1
                            ' RecordEvent here pairs the number of successes so far with the
                            ' table's insert count, for example 2 of 5 after the second accepted
                            ' add.
                            RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                            ' With gRefreshDatabase set, the row ends up holding exactly what
                            ' QuickBooks returned, not the values that were typed into it before
                            ' the add.
                            If gRefreshDatabase Then
                                ' The row is deleted under its local ListID and then rewritten
                                ' from the AddRs response. The row therefore ends up keyed by
                                ' the ListID QuickBooks returned, which is also the one passed
                                ' to SetOperationFieldListID below.
                                DeleteListRecordFromDB(TableNameDB, _tempInventorySite.ListID, False)
                                inventorySiteList = New List(Of InventorySite)
                                ' The True selects the InventorySiteAddRs tag, and the walk's
                                ' //InventorySiteRet search then picks up the site QuickBooks
                                ' returned with the answer.
                                WalkInventorySiteQueryRs(inventorySiteList, gResponse, True)
                                ' As on the refresh path, UserData is taken from gUserData, which
                                ' UpdateQB set from this same row before dispatching it here.
                                inventorySiteList.First.UserData = gUserData
                                ' The old row has just been deleted, so unless a row with the
                                ' returned ListID already exists, the provider routine's lookup
                                ' finds nothing and this write is an INSERT.
                                SendResponseToDatabase()
                                gOperationResult = "Added"
                                SetOperationFieldListID(TableNameDB, inventorySiteList.First.ListID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' Without the rewrite, this method changes the row's operation
                                ' field only when gSetOperationFieldToResult is set. Otherwise the
                                ' field is left exactly as it was.
                                If gSetOperationFieldToResult Then
                                    gOperationResult = "Added"
                                    SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                                End If
                            End If
                        Else
                            ' The key is gIDKEYUpdating, the local ListID, because a rejected add
                            ' has no QuickBooks ID to report.
                            NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error adding record. Table: InventorySite. " & gStatusMessage, gMyName, False)
                            gOperationResult = "Error"
                            ' A rejection from QuickBooks always marks the row's operation
                            ' field. A failed local check (below) marks it only when
                            ' gSetOperationFieldToResult is set.
                            SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                            RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                        End If
                    Else
                        ' Here the body failed to build and NewSendRequest never ran. Whatever the
                        ' request builder holds is still stored, with the build message standing
                        ' in the response slot.
                        gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _statusMessage))
                        ' A failed build marks the operation field whatever
                        ' gSetOperationFieldToResult says. A failed check in the branch below
                        ' marks it only when that option is set.
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    End If
                Else
                    ' The response slot holds the check message instead of response XML, so
                    ' each ListID still gets one entry in both lists.
                    gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _statusMessage))
                    ' The log line includes the check message and the local ListID, so the reason
                    ' a record was held back can be read without opening the request lists.
                    glog.LogEntry(gError, "InventorySite table. ListID: " & _tempInventorySite.ListID & ". Error . " & _statusMessage, gMyName, False)
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    End If
                    ' NewError records the check message under gIDKEYUpdating. A held-back record
                    ' therefore appears in the error records as well as in the log, whether or not
                    ' its operation field was marked.
                    NewError(TableNameQB, "AddRecords", _statusMessage, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. InventorySite table. ListID:" + _tempInventorySite.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one modified site to QuickBooks. On status 3200 it resends with the EditSequence
    ''' QuickBooks reports as current.
    ''' </summary>
    Private Sub ModRecords(_tempInventorySite As InventorySite, _requestID As Integer)
        Try
            Dim _statusMessage, _lastStatusMessage As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            Else
                _statusMessage = ""
                _lastStatusMessage = ""
                ' An empty result from CheckBeforeSend_ModRq means the record may be sent. Any
                ' other text stops it before a request is built.
                _lastStatusMessage = _tempInventorySite.CheckBeforeSend_ModRq()
                If _lastStatusMessage = "" Then
' The jump back lands here, after the check. CheckBeforeSend_ModRq therefore runs once per record,
' while building, sending and parsing the answer repeat on every 3200 retry.
RestartModRecords:
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _statusMessage = _tempInventorySite.BuildXml_ModRq()
                    If _statusMessage = "" Then
                        BuildXmlTableFooterModRq(TableNameQB)
                        'append closing tags
                        gResponse = gXmlBuilder.NewSendRequest
                        ' The 3200 test just below reads gStatusCode, and nothing runs between the
                        ' two, so this call is what sets the code for the ModRs answer.
                        GetAttributesFromModRs(TableNameQB)
                        ' On status 3200, the ModRs response is parsed to get the site's
                        ' current EditSequence. That value is copied onto the record, and the
                        ' request is rebuilt from the header with the same request ID and sent
                        ' again. There is no attempt limit: the jump repeats for as long as
                        ' the answer stays 3200.
                        If gStatusCode = "3200" Then
                            ' _modRs is a local list, so parsing the rejected answer for its
                            ' EditSequence leaves inventorySiteList and UpdateQB's loop untouched.
                            Dim _modRs As New List(Of InventorySite)
                            ' The fourth argument selects InventorySiteModRs. The walk's own
                            ' status test reads gStatusCode, which is 3200 here and so passes its
                            ' check that the code is 0 or more.
                            WalkInventorySiteQueryRs(_modRs, gResponse, False, True)
                            ' First throws if the response holds no InventorySiteRet. The
                            ' outer catch then logs it and the record is not retried.
                            _tempInventorySite.EditSequence = _modRs.First.EditSequence
                            GoTo RestartModRecords
                        End If
                        ' This point is reached only once the status is no longer 3200, so
                        ' everything that follows describes the final attempt for this record.
                        If gResponseQBError <> "" Then
                            gOperationResult = "Error"
                        Else
                            gOperationResult = gStatusSeverity
                        End If
                        ' The pairs are added only after the last attempt. A record that needed
                        ' retries leaves one request and one response in the lists, both from its
                        ' final send.
                        gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gResponse))
                        ' Only modifies QuickBooks accepts are counted. This count drives
                        ' the RecordEvent progress below.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            gRecordUpdated += 1
                            ' Progress pairs accepted modifies with the table's update count, for
                            ' example 3 of 4 after the third success.
                            RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                            ' Updated is set before the refresh branch, so the
                            ' SetOperationFieldListID call in that branch records Updated and
                            ' not the severity set above.
                            gOperationResult = "Updated"
                            If gRefreshDatabase Then
                                inventorySiteList = New List(Of InventorySite)
                                ' No delete happens on this path. The row is rewritten under
                                ' the ListID carried in the ModRs response, and the
                                ' EditSequence stored is the new one from QuickBooks.
                                WalkInventorySiteQueryRs(inventorySiteList, gResponse, False, True)
                                ' UserData is restored from gUserData, which UpdateQB set from
                                ' this same row before dispatching it.
                                inventorySiteList.First.UserData = gUserData
                                ' When ModRs returns the same ListID, the provider routine finds
                                ' the existing row and runs an UPDATE rather than an INSERT.
                                SendResponseToDatabase()
                                SetOperationFieldListID(TableNameDB, inventorySiteList.First.ListID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' Without the rewrite, the row keeps its local values, including
                                ' the EditSequence it was sent with rather than the new one
                                ' QuickBooks returned.
                                If gSetOperationFieldToResult Then
                                    gOperationResult = "Updated"
                                    SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                                End If
                            End If
                        Else
                            ' The error is recorded under gIDKEYUpdating, the row's ListID, and
                            ' the row's operation field is marked Error just below.
                            NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: InventorySite. " & gStatusMessage, gMyName, False)
                            gOperationResult = "Error"
                            SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                            RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        End If
                    Else
                        ' The ModRq body failed to build, so nothing was sent to QuickBooks. The
                        ' stored response is the build message.
                        gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _statusMessage))
                        gOperationResult = "Error"
                        ' As in AddRecords, a failed build marks the field whatever
                        ' gSetOperationFieldToResult says.
                        SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    End If
                Else
                    gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _lastStatusMessage))
                    ' The check message is in _lastStatusMessage, which only CheckBeforeSend_ModRq
                    ' sets. _statusMessage belongs to the build step and is not used on this
                    ' branch.
                    glog.LogEntry(gError, "InventorySite table. ListID: " & _tempInventorySite.ListID & ". Error . " & _lastStatusMessage, gMyName, False)
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    End If
                    NewError(TableNameQB, "ModRecords", _lastStatusMessage, gIDKEYUpdating)
                    ' The status text names a database parse error, as in AddRecords. The record
                    ' was rejected before any request was built.
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. InventorySite table. ListID:" + _tempInventorySite.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'Sends information into the database
    Private Sub SendResponseToDatabase()
        Try
            'Send records to database
            Select Case gDatabaseSchema.DbType
                ' Any other database type writes nothing and raises no error.
                Case DatabaseType.Access
                    ' Every provider routine loops over the class field inventorySiteList, so the
                    ' caller must place the sites to write there before calling this method.
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    ' Azure goes through the same SqlClient-based routine as SQL Server, with the
                    ' same SQL text and parameters.
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Failures caught here are only logged. No NewError record is made, and the caller is
            ' not told, since this method returns nothing.
            glog.LogEntry(gError, "Error Sending InventorySite Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes inventorySiteList to Access through OleDb. Each site becomes an UPDATE when its
    ''' ListID is already in the table and an INSERT otherwise, and each record has its own
    ''' error handling.
    ''' </summary>
    Private Sub AccessPopulate()
        ' _command holds the lookup SQL. _insertCommand holds the UPDATE or INSERT text as it
        ' grows, and it is what the catch logs when a record fails.
        Dim _command As String = ""
        Dim _insertCommand As String = ""
        Dim _fieldNameCommand As String = ""
        Dim _fieldValueCommand As String = ""
        ' _count is declared outside the loop. When the lookup below is skipped, the
        ' UPDATE-or-INSERT choice uses the count from the last lookup that ran in this call, or 0
        ' if none has run.
        Dim _count As Object = 0

        ' On the refresh and rewrite paths this list holds a single site. On Populate and
        ' RefreshFromQB it holds every site parsed from the answer.
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                ' Exit Sub stops at the current record. Rows already written stay in the
                ' table, and the ones after it are not sent.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' gRecordSent rises before the write, so progress also counts records
                    ' whose write then fails.
                    gRecordSent += 1
                    ' Clearing the text for each record means a failing record's log line shows
                    ' only its own SQL, or an empty text if it fails before any SQL is built.
                    _insertCommand = ""
                    RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                    ' Progress is raised before the write, so the last event, such as 10 of 10,
                    ' arrives before the tenth row is actually stored.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    'Need to negate demo row
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        _command = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                        ' commandAccess is not declared in this method. A new command is created
                        ' for the lookup and is then replaced by the UPDATE or INSERT command
                        ' below.
                        commandAccess = New OleDb.OleDbCommand(_command, oConnAccess)
                        ' If(ListID, "") sends an empty string when ListID is Nothing, so the
                        ' lookup parameter always has a value.
                        commandAccess.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        ' A ListID stored twice gives a count of 2. That also takes the UPDATE
                        ' path, and its WHERE then changes both rows.
                        _count = commandAccess.ExecuteScalar()
                    End If
                    ' _count is an Object because COUNT(*) comes back as a different numeric
                    ' type from each provider. The comparison with 0 is resolved at run time.
                    If _count > 0 Then
                        _insertCommand = "UPDATE inventorysite Set "
                        ' OleDb binds parameters by position, not by name. Each AddWithValue
                        ' must therefore come in the same order as its placeholder in the SQL
                        ' text. ListID is added last because its placeholder sits in the
                        ' closing WHERE.
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            ' In the UPDATE, TimeCreated, TimeModified, EditSequence, Name,
                            ' IsActive, IsDefaultSite and UserData are set only when
                            ' non-empty, so an empty value keeps what the row holds.
                            If _tempInventorySite.TimeCreated <> "" Then
                                ' Convert.ToDateTime throws on text it cannot parse. The catch
                                ' below logs the ListID with the SQL built so far and moves on
                                ' to the next record.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                ' TimeCreated is the only SET clause written without a leading
                                ' comma. When it is missing, the text begins with Set followed by
                                ' a comma, and the Replace further down removes that comma.
                                _insertCommand = _insertCommand & "TimeCreated=@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                ' Convert.ToDateTime parses text using the current culture, so the
                                ' text DateTimeFromQBToDB stored must be readable in the culture
                                ' the program runs under.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _insertCommand = _insertCommand & ",TimeModified=@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _insertCommand = _insertCommand & ",EditSequence=@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _insertCommand = _insertCommand & ",Name=@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                ' Convert.ToBoolean accepts true or false in any letter case;
                                ' any other text throws into the per-record catch.
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _insertCommand = _insertCommand & ",IsActive=@IsActive"
                            End If
                            ' From here on every nullable text column is always written. The SET
                            ' list is therefore never empty, even when all the fields before this
                            ' point are empty.
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            Else
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", DBNull.Value)
                            End If
                            ' The nullable text columns are always in the SET list and get
                            ' DBNull when empty, so a value cleared in QuickBooks is also
                            ' cleared in the table.
                            _insertCommand = _insertCommand & ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            ' IsDefaultSite follows the IsActive pattern: it is converted to
                            ' Boolean and set only when present, so an empty value keeps the
                            ' stored flag.
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _insertCommand = _insertCommand & ",IsDefaultSite=@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            Else
                                .Parameters.AddWithValue("@SiteDesc", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteDesc=@SiteDesc"
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            Else
                                .Parameters.AddWithValue("@Contact", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Contact=@Contact"
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            Else
                                .Parameters.AddWithValue("@Phone", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Phone=@Phone"
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            Else
                                .Parameters.AddWithValue("@Fax", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Fax=@Fax"
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            Else
                                .Parameters.AddWithValue("@Email", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Email=@Email"
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_City", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_City=@SiteAddress_City"
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_State", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_State=@SiteAddress_State"
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Country", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Country=@SiteAddress_Country"
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            ' For any non-empty text, > "" is True, and for empty text or Nothing
                            ' it is False. This test therefore selects the same cases as the <> ""
                            ' used on the other fields.
                            If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            ' UserData is set only when non-empty. A write whose site carries no
                            ' UserData leaves the stored value alone instead of clearing it.
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                _insertCommand = _insertCommand & ",UserData=@UserData"
                            End If
                            ' Worked case: with TimeCreated empty and TimeModified set, the text
                            ' starts UPDATE inventorysite Set ,TimeModified= and becomes UPDATE
                            ' inventorysite Set TimeModified=. When TimeCreated is present there
                            ' is no such comma and nothing changes.
                            _insertCommand = _insertCommand.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _insertCommand = _insertCommand & " WHERE ListID=@ListID"
                            End If
                            ' The command is created with no connection, so it must be
                            ' attached here before it runs.
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        ' The statement runs on oConnAccess, which this routine never opens. On
                        ' the Populate path it is opened through OpenDatabaseConnection before the
                        ' write pass starts.
                        commandAccess.ExecuteNonQuery()
                        ' Each record gets its own command, which is disposed once it has run.
                        commandAccess.Dispose()
                        ' gRowsUpdated counts statements run, not rows changed. The row count that
                        ' ExecuteNonQuery returns is not read.
                        gRowsUpdated += 1
                    Else
                        ' The INSERT lists only non-empty fields, so a column whose value is
                        ' empty is left out and takes the table's default.
                        _fieldNameCommand = ""
                        _fieldValueCommand = ""
                        ' The INSERT is built from two parallel strings, one for column names and
                        ' one for placeholders, which are joined only at the end.
                        _insertCommand = "INSERT INTO inventorysite ( "
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            ' ListID opens both strings without a comma, and every later field
                            ' adds its own leading comma.
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _fieldNameCommand += "ListID"
                                _fieldValueCommand += "@ListID"
                            End If
                            If _tempInventorySite.TimeCreated <> "" Then
                                ' Here the two timestamps go in as DateTime values, and IsActive
                                ' and IsDefaultSite as Booleans. Every other field is passed as a
                                ' string.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                _fieldNameCommand += ",TimeCreated"
                                _fieldValueCommand += ",@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _fieldNameCommand += ",TimeModified"
                                _fieldValueCommand += ",@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _fieldNameCommand += ",EditSequence"
                                _fieldValueCommand += ",@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _fieldNameCommand += ",Name"
                                _fieldValueCommand += ",@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _fieldNameCommand += ",IsActive"
                                _fieldValueCommand += ",@IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                                _fieldNameCommand += ",ParentSiteRef_ListID"
                                _fieldValueCommand += ",@ParentSiteRef_ListID"
                            End If
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                                _fieldNameCommand += ",ParentSiteRef_FullName"
                                _fieldValueCommand += ",@ParentSiteRef_FullName"
                            End If
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _fieldNameCommand += ",IsDefaultSite"
                                _fieldValueCommand += ",@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                                _fieldNameCommand += ",SiteDesc"
                                _fieldValueCommand += ",@SiteDesc"
                            End If
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                                _fieldNameCommand += ",Contact"
                                _fieldValueCommand += ",@Contact"
                            End If
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                                _fieldNameCommand += ",Phone"
                                _fieldValueCommand += ",@Phone"
                            End If
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                                _fieldNameCommand += ",Fax"
                                _fieldValueCommand += ",@Fax"
                            End If
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                                _fieldNameCommand += ",Email"
                                _fieldValueCommand += ",@Email"
                            End If
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                                _fieldNameCommand += ",SiteAddress_Addr1"
                                _fieldValueCommand += ",@SiteAddress_Addr1"
                            End If
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                                _fieldNameCommand += ",SiteAddress_Addr2"
                                _fieldValueCommand += ",@SiteAddress_Addr2"
                            End If
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                                _fieldNameCommand += ",SiteAddress_Addr3"
                                _fieldValueCommand += ",@SiteAddress_Addr3"
                            End If
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                                _fieldNameCommand += ",SiteAddress_Addr4"
                                _fieldValueCommand += ",@SiteAddress_Addr4"
                            End If
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                                _fieldNameCommand += ",SiteAddress_Addr5"
                                _fieldValueCommand += ",@SiteAddress_Addr5"
                            End If
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                                _fieldNameCommand += ",SiteAddress_City"
                                _fieldValueCommand += ",@SiteAddress_City"
                            End If
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                                _fieldNameCommand += ",SiteAddress_State"
                                _fieldValueCommand += ",@SiteAddress_State"
                            End If
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                                _fieldNameCommand += ",SiteAddress_PostalCode"
                                _fieldValueCommand += ",@SiteAddress_PostalCode"
                            End If
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                                _fieldNameCommand += ",SiteAddress_Country"
                                _fieldValueCommand += ",@SiteAddress_Country"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                                _fieldNameCommand += ",SiteAddressBlock_Addr1"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr1"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                                _fieldNameCommand += ",SiteAddressBlock_Addr2"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr2"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                                _fieldNameCommand += ",SiteAddressBlock_Addr3"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr3"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                                _fieldNameCommand += ",SiteAddressBlock_Addr4"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr4"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                                _fieldNameCommand += ",SiteAddressBlock_Addr5"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr5"
                            End If
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                _fieldNameCommand += ",UserData"
                                _fieldValueCommand += ",@UserData"
                            End If
                            ' For example, a record with only ListID and Name gives: INSERT
                            ' INTO inventorysite ( ListID,Name ) VALUES ( @ListID,@Name ).
                            _insertCommand += _fieldNameCommand & " ) VALUES ( " & _fieldValueCommand & " )"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        ' Parameters were added in the same order as the columns, which OleDb's
                        ' positional binding requires for the VALUES list as well.
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        ' gRowsAdded counts each INSERT that completed, in the same way
                        ' gRowsUpdated counts UPDATEs. A failed statement increments neither.
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' The log line carries the SQL text, so the failing statement can be read. The
                ' record is skipped and the loop continues.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempInventorySite.ListID & ". " & _insertCommand & " " + ex.Message, gMyName, False)
                ' NewError gets an empty key here. The ListID of the failed record appears only in
                ' the log line above.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as AccessPopulate for SQL Server; it is used for DbType 2 and 4.
    ''' </summary>
    Private Sub SQLServerPopulate()
        ' These locals mirror those in AccessPopulate, including an Object-typed _count that keeps
        ' its value across records whenever a lookup is skipped.
        Dim _command As String = ""
        Dim _insertCommand As String = ""
        Dim _fieldNameCommand As String = ""
        Dim _fieldValueCommand As String = ""
        Dim _count As Object = 0

        ' The loop walks the same class field as the Access routine, so the single-site and
        ' all-sites cases apply here in the same way.
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent += 1
                    _insertCommand = ""
                    RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    'Need to negate demo row
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        _command = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                        ' SqlClient binds parameters by name, so the @ListID in the text and the
                        ' parameter name must match exactly.
                        commandSQL = New SqlCommand(_command, oConnSQL)
                        commandSQL.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        ' SQL Server returns COUNT(*) as an Integer, which the late-bound
                        ' comparison below handles directly.
                        _count = commandSQL.ExecuteScalar()
                    End If
                    If _count > 0 Then
                        ' As in Access, empty nullable text columns are written as DBNull, and
                        ' the other fields are set only when non-empty.
                        _insertCommand = "UPDATE inventorysite Set "
                        ' Because SqlClient matches parameters by name, the order in which they
                        ' are added below does not have to follow the text, as it must for OleDb.
                        ' The order is kept the same anyway.
                        commandSQL = New SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            If _tempInventorySite.TimeCreated <> "" Then
                                ' AddWithValue infers a DateTime parameter from the converted
                                ' value, so the column receives a date rather than text.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                _insertCommand = _insertCommand & "TimeCreated=@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _insertCommand = _insertCommand & ",TimeModified=@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _insertCommand = _insertCommand & ",EditSequence=@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _insertCommand = _insertCommand & ",Name=@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                ' A Boolean passed to AddWithValue is sent to SQL Server as a bit
                                ' value.
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _insertCommand = _insertCommand & ",IsActive=@IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            Else
                                ' DBNull.Value stores NULL in the column, which is how a value
                                ' cleared in QuickBooks is also cleared here.
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _insertCommand = _insertCommand & ",IsDefaultSite=@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            Else
                                .Parameters.AddWithValue("@SiteDesc", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteDesc=@SiteDesc"
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            Else
                                .Parameters.AddWithValue("@Contact", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Contact=@Contact"
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            Else
                                .Parameters.AddWithValue("@Phone", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Phone=@Phone"
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            Else
                                .Parameters.AddWithValue("@Fax", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Fax=@Fax"
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            Else
                                .Parameters.AddWithValue("@Email", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Email=@Email"
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_City", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_City=@SiteAddress_City"
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_State", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_State=@SiteAddress_State"
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Country", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Country=@SiteAddress_Country"
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            ' This is the same > "" test as in Access. It passes exactly the
                            ' non-empty strings, as <> "" does.
                            If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                ' As in Access, an empty UserData is left out of the SET list, so
                                ' the stored value survives the update.
                                _insertCommand = _insertCommand & ",UserData=@UserData"
                            End If
                            ' This is the same comma removal as in Access. It changes only text
                            ' that begins with Set followed by a comma, which happens whenever
                            ' TimeCreated is empty.
                            _insertCommand = _insertCommand.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _insertCommand = _insertCommand & " WHERE ListID=@ListID"
                            End If
                            ' oConnSQL must already be open, since this routine neither opens nor
                            ' closes it.
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsUpdated += 1
                    Else
                        ' Only non-empty fields go into the INSERT. The example given for
                        ' Access holds here with the same @ names.
                        _fieldNameCommand = ""
                        _fieldValueCommand = ""
                        _insertCommand = "INSERT INTO inventorysite ( "
                        commandSQL = New SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _fieldNameCommand += "ListID"
                                _fieldValueCommand += "@ListID"
                            End If
                            If _tempInventorySite.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                _fieldNameCommand += ",TimeCreated"
                                _fieldValueCommand += ",@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _fieldNameCommand += ",TimeModified"
                                _fieldValueCommand += ",@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _fieldNameCommand += ",EditSequence"
                                _fieldValueCommand += ",@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _fieldNameCommand += ",Name"
                                _fieldValueCommand += ",@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _fieldNameCommand += ",IsActive"
                                _fieldValueCommand += ",@IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                                _fieldNameCommand += ",ParentSiteRef_ListID"
                                _fieldValueCommand += ",@ParentSiteRef_ListID"
                            End If
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                                _fieldNameCommand += ",ParentSiteRef_FullName"
                                _fieldValueCommand += ",@ParentSiteRef_FullName"
                            End If
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _fieldNameCommand += ",IsDefaultSite"
                                _fieldValueCommand += ",@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                                _fieldNameCommand += ",SiteDesc"
                                _fieldValueCommand += ",@SiteDesc"
                            End If
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                                _fieldNameCommand += ",Contact"
                                _fieldValueCommand += ",@Contact"
                            End If
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                                _fieldNameCommand += ",Phone"
                                _fieldValueCommand += ",@Phone"
                            End If
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                                _fieldNameCommand += ",Fax"
                                _fieldValueCommand += ",@Fax"
                            End If
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                                _fieldNameCommand += ",Email"
                                _fieldValueCommand += ",@Email"
                            End If
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                                _fieldNameCommand += ",SiteAddress_Addr1"
                                _fieldValueCommand += ",@SiteAddress_Addr1"
                            End If
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                                _fieldNameCommand += ",SiteAddress_Addr2"
                                _fieldValueCommand += ",@SiteAddress_Addr2"
                            End If
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                                _fieldNameCommand += ",SiteAddress_Addr3"
                                _fieldValueCommand += ",@SiteAddress_Addr3"
                            End If
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                                _fieldNameCommand += ",SiteAddress_Addr4"
                                _fieldValueCommand += ",@SiteAddress_Addr4"
                            End If
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                                _fieldNameCommand += ",SiteAddress_Addr5"
                                _fieldValueCommand += ",@SiteAddress_Addr5"
                            End If
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                                _fieldNameCommand += ",SiteAddress_City"
                                _fieldValueCommand += ",@SiteAddress_City"
                            End If
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                                _fieldNameCommand += ",SiteAddress_State"
                                _fieldValueCommand += ",@SiteAddress_State"
                            End If
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                                _fieldNameCommand += ",SiteAddress_PostalCode"
                                _fieldValueCommand += ",@SiteAddress_PostalCode"
                            End If
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                                _fieldNameCommand += ",SiteAddress_Country"
                                _fieldValueCommand += ",@SiteAddress_Country"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                                _fieldNameCommand += ",SiteAddressBlock_Addr1"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr1"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                                _fieldNameCommand += ",SiteAddressBlock_Addr2"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr2"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                                _fieldNameCommand += ",SiteAddressBlock_Addr3"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr3"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                                _fieldNameCommand += ",SiteAddressBlock_Addr4"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr4"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                                _fieldNameCommand += ",SiteAddressBlock_Addr5"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr5"
                            End If
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                _fieldNameCommand += ",UserData"
                                _fieldValueCommand += ",@UserData"
                            End If
                            ' Example with these names: a site with ListID, Name and Phone gives
                            ' INSERT INTO inventorysite ( ListID,Name,Phone ) VALUES (
                            ' @ListID,@Name,@Phone ).
                            _insertCommand += _fieldNameCommand & " ) VALUES ( " & _fieldValueCommand & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        ' The INSERT runs on the same connection as the lookup, and the command is
                        ' disposed right after it runs.
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' The SQL text is logged with the error, and the loop goes on to the next
                ' record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempInventorySite.ListID & ". " & _insertCommand & " " + ex.Message, gMyName, False)
                ' As in Access, NewError gets no key, and the ListID appears only in the log line.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as AccessPopulate for MySQL.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim _command As String = ""
        Dim _insertCommand As String = ""
        Dim _fieldNameCommand As String = ""
        Dim _fieldValueCommand As String = ""
        ' _count is an Object here too. MySQL returns COUNT(*) as a 64-bit integer rather than an
        ' Integer, and the late-bound comparison below accepts either.
        Dim _count As Object = 0

        ' The same class field is walked as for the other providers, and the cancel check,
        ' progress events and lookup follow the Access flow.
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent += 1
                    _insertCommand = ""
                    RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    'Need to negate demo row
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        _command = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                        ' MySql.Data accepts @-prefixed names in the SQL text and binds the
                        ' parameters by those names.
                        commandMySQL = New MySqlCommand(_command, oConnMySQL)
                        commandMySQL.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        ' Any count above 0 chooses UPDATE, including a count of 2 or more when a
                        ' ListID is stored more than once.
                        _count = commandMySQL.ExecuteScalar()
                    End If
                    If _count > 0 Then
                        ' As in the other providers, empty nullable text columns are written
                        ' as NULL, and the other fields are set only when non-empty.
                        _insertCommand = "UPDATE inventorysite Set "
                        commandMySQL = New MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If _tempInventorySite.TimeCreated <> "" Then
                                ' The converted DateTime values reach MySQL as date parameters,
                                ' not as text.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                _insertCommand = _insertCommand & "TimeCreated=@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _insertCommand = _insertCommand & ",TimeModified=@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _insertCommand = _insertCommand & ",EditSequence=@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _insertCommand = _insertCommand & ",Name=@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _insertCommand = _insertCommand & ",IsActive=@IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            Else
                                ' An empty value is bound as DBNull, so MySQL stores NULL for the
                                ' parent site when the site has none.
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _insertCommand = _insertCommand & ",IsDefaultSite=@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            Else
                                .Parameters.AddWithValue("@SiteDesc", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteDesc=@SiteDesc"
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            Else
                                .Parameters.AddWithValue("@Contact", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Contact=@Contact"
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            Else
                                .Parameters.AddWithValue("@Phone", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Phone=@Phone"
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            Else
                                .Parameters.AddWithValue("@Fax", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Fax=@Fax"
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            Else
                                .Parameters.AddWithValue("@Email", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",Email=@Email"
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_City", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_City=@SiteAddress_City"
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_State", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_State=@SiteAddress_State"
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            Else
                                .Parameters.AddWithValue("@SiteAddress_Country", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddress_Country=@SiteAddress_Country"
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            ' The > "" test again selects only non-empty text, the same cases as
                            ' <> "".
                            If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            Else
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", DBNull.Value)
                            End If
                            _insertCommand = _insertCommand & ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                _insertCommand = _insertCommand & ",UserData=@UserData"
                            End If
                            ' This is the same comma removal. A comma right after Set appears only
                            ' when TimeCreated was empty.
                            _insertCommand = _insertCommand.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _insertCommand = _insertCommand & " WHERE ListID=@ListID"
                            End If
                            ' The connection is attached only after the text is complete, because
                            ' the command was created without one.
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        ' gRowsUpdated rises only after ExecuteNonQuery returns, so a failing
                        ' UPDATE is not counted.
                        gRowsUpdated += 1
                    Else
                        _fieldNameCommand = ""
                        _fieldValueCommand = ""
                        ' Only non-empty fields are inserted; omitted columns take their
                        ' defaults.
                        _insertCommand = "INSERT INTO inventorysite ( "
                        commandMySQL = New MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                                _fieldNameCommand += "ListID"
                                _fieldValueCommand += "@ListID"
                            End If
                            If _tempInventorySite.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                                _fieldNameCommand += ",TimeCreated"
                                _fieldValueCommand += ",@TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                                _fieldNameCommand += ",TimeModified"
                                _fieldValueCommand += ",@TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                                _fieldNameCommand += ",EditSequence"
                                _fieldValueCommand += ",@EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                                _fieldNameCommand += ",Name"
                                _fieldValueCommand += ",@Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                                _fieldNameCommand += ",IsActive"
                                _fieldValueCommand += ",@IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                                _fieldNameCommand += ",ParentSiteRef_ListID"
                                _fieldValueCommand += ",@ParentSiteRef_ListID"
                            End If
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                                _fieldNameCommand += ",ParentSiteRef_FullName"
                                _fieldValueCommand += ",@ParentSiteRef_FullName"
                            End If
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                                _fieldNameCommand += ",IsDefaultSite"
                                _fieldValueCommand += ",@IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                                _fieldNameCommand += ",SiteDesc"
                                _fieldValueCommand += ",@SiteDesc"
                            End If
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                                _fieldNameCommand += ",Contact"
                                _fieldValueCommand += ",@Contact"
                            End If
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                                _fieldNameCommand += ",Phone"
                                _fieldValueCommand += ",@Phone"
                            End If
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                                _fieldNameCommand += ",Fax"
                                _fieldValueCommand += ",@Fax"
                            End If
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                                _fieldNameCommand += ",Email"
                                _fieldValueCommand += ",@Email"
                            End If
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                                _fieldNameCommand += ",SiteAddress_Addr1"
                                _fieldValueCommand += ",@SiteAddress_Addr1"
                            End If
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                                _fieldNameCommand += ",SiteAddress_Addr2"
                                _fieldValueCommand += ",@SiteAddress_Addr2"
                            End If
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                                _fieldNameCommand += ",SiteAddress_Addr3"
                                _fieldValueCommand += ",@SiteAddress_Addr3"
                            End If
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                                _fieldNameCommand += ",SiteAddress_Addr4"
                                _fieldValueCommand += ",@SiteAddress_Addr4"
                            End If
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                                _fieldNameCommand += ",SiteAddress_Addr5"
                                _fieldValueCommand += ",@SiteAddress_Addr5"
                            End If
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                                _fieldNameCommand += ",SiteAddress_City"
                                _fieldValueCommand += ",@SiteAddress_City"
                            End If
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                                _fieldNameCommand += ",SiteAddress_State"
                                _fieldValueCommand += ",@SiteAddress_State"
                            End If
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                                _fieldNameCommand += ",SiteAddress_PostalCode"
                                _fieldValueCommand += ",@SiteAddress_PostalCode"
                            End If
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                                _fieldNameCommand += ",SiteAddress_Country"
                                _fieldValueCommand += ",@SiteAddress_Country"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                                _fieldNameCommand += ",SiteAddressBlock_Addr1"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr1"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                                _fieldNameCommand += ",SiteAddressBlock_Addr2"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr2"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                                _fieldNameCommand += ",SiteAddressBlock_Addr3"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr3"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                                _fieldNameCommand += ",SiteAddressBlock_Addr4"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr4"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                                _fieldNameCommand += ",SiteAddressBlock_Addr5"
                                _fieldValueCommand += ",@SiteAddressBlock_Addr5"
                            End If
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                                _fieldNameCommand += ",UserData"
                                _fieldValueCommand += ",@UserData"
                            End If
                            ' Worked example: a site with ListID, Name and Email set gives INSERT
                            ' INTO inventorysite ( ListID,Name,Email ) VALUES (
                            ' @ListID,@Name,@Email ).
                            _insertCommand += _fieldNameCommand & " ) VALUES ( " & _fieldValueCommand & " )"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        ' gRowsAdded rises only after a completed INSERT, and it is shared with
                        ' the other provider routines.
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' A failing record is logged with its SQL text and skipped.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempInventorySite.ListID & ". " & _insertCommand & " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same flow for Oracle, with :name placeholders.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _command As String = ""
        Dim _insertCommand As String = ""
        Dim _fieldNameCommand As String = ""
        Dim _fieldValueCommand As String = ""
        ' _count is an Object here as well. ODP.NET returns COUNT(*) as a Decimal, which the
        ' late-bound comparison below still handles.
        Dim _count As Object = 0

        ' Oracle follows the same loop shape as the other providers. It differs in the :name
        ' placeholders, in passing the flag fields as raw text, and in leaving empty columns
        ' unchanged in its UPDATE.
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent += 1
                    _insertCommand = ""
                    RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    'Need to negate demo row
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        ' Oracle placeholders use a colon prefix, while the parameter objects
                        ' below are named without it.
                        _command = "SELECT COUNT(*) FROM inventorysite WHERE ListID = :ListID"
                        commandOracle = New OracleCommand(_command, oConnOracle)
                        ' OracleParameter is built from a name without the colon and a value,
                        ' while the SQL text refers to it as :ListID.
                        commandOracle.Parameters.Add(New OracleParameter("ListID", If(_tempInventorySite.ListID, "")))
                        _count = commandOracle.ExecuteScalar()
                    End If
                    If _count > 0 Then
                        _insertCommand = "UPDATE inventorysite Set "
                        ' ODP.NET binds parameters by position unless BindByName is set, so
                        ' they must be added in the order their :names appear in the text.
                        ' ListID goes last to match the WHERE.
                        commandOracle = New OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If _tempInventorySite.TimeCreated <> "" Then
                                ' Oracle receives a .NET DateTime here, which is bound as a date
                                ' value.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated)))
                                _insertCommand = _insertCommand & "TimeCreated=:TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified)))
                                _insertCommand = _insertCommand & ",TimeModified=:TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                ' Every field in this UPDATE has its own If, so the number and
                                ' order of parameters change from site to site. Positional binding
                                ' stays correct only because each parameter is added right beside
                                ' its own clause.
                                .Parameters.Add(New OracleParameter("EditSequence", _tempInventorySite.EditSequence))
                                _insertCommand = _insertCommand & ",EditSequence=:EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.Add(New OracleParameter("Name", _tempInventorySite.Name))
                                _insertCommand = _insertCommand & ",Name=:Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                ' Oracle is passed the raw IsActive string, not a Boolean as
                                ' in the other three routines; IsDefaultSite is handled the
                                ' same way.
                                .Parameters.Add(New OracleParameter("IsActive", _tempInventorySite.IsActive))
                                _insertCommand = _insertCommand & ",IsActive=:IsActive"
                            End If
                            ' In the Oracle UPDATE, every column, nullable text included, is
                            ' set only when non-empty. An empty value leaves the stored one
                            ' unchanged, whereas the other providers write NULL.
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID))
                                _insertCommand = _insertCommand & ",ParentSiteRef_ListID=:ParentSiteRef_ListID"
                            End If
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName))
                                _insertCommand = _insertCommand & ",ParentSiteRef_FullName=:ParentSiteRef_FullName"
                            End If
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.Add(New OracleParameter("IsDefaultSite", _tempInventorySite.IsDefaultSite))
                                _insertCommand = _insertCommand & ",IsDefaultSite=:IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.Add(New OracleParameter("SiteDesc", _tempInventorySite.SiteDesc))
                                _insertCommand = _insertCommand & ",SiteDesc=:SiteDesc"
                            End If
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.Add(New OracleParameter("Contact", _tempInventorySite.Contact))
                                _insertCommand = _insertCommand & ",Contact=:Contact"
                            End If
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.Add(New OracleParameter("Phone", _tempInventorySite.Phone))
                                _insertCommand = _insertCommand & ",Phone=:Phone"
                            End If
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.Add(New OracleParameter("Fax", _tempInventorySite.Fax))
                                _insertCommand = _insertCommand & ",Fax=:Fax"
                            End If
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.Add(New OracleParameter("Email", _tempInventorySite.Email))
                                _insertCommand = _insertCommand & ",Email=:Email"
                            End If
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1))
                                _insertCommand = _insertCommand & ",SiteAddress_Addr1=:SiteAddress_Addr1"
                            End If
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2))
                                _insertCommand = _insertCommand & ",SiteAddress_Addr2=:SiteAddress_Addr2"
                            End If
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3))
                                _insertCommand = _insertCommand & ",SiteAddress_Addr3=:SiteAddress_Addr3"
                            End If
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4))
                                _insertCommand = _insertCommand & ",SiteAddress_Addr4=:SiteAddress_Addr4"
                            End If
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5))
                                _insertCommand = _insertCommand & ",SiteAddress_Addr5=:SiteAddress_Addr5"
                            End If
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_City", _tempInventorySite.SiteAddress_City))
                                _insertCommand = _insertCommand & ",SiteAddress_City=:SiteAddress_City"
                            End If
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_State", _tempInventorySite.SiteAddress_State))
                                _insertCommand = _insertCommand & ",SiteAddress_State=:SiteAddress_State"
                            End If
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode))
                                _insertCommand = _insertCommand & ",SiteAddress_PostalCode=:SiteAddress_PostalCode"
                            End If
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Country", _tempInventorySite.SiteAddress_Country))
                                _insertCommand = _insertCommand & ",SiteAddress_Country=:SiteAddress_Country"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1))
                                _insertCommand = _insertCommand & ",SiteAddressBlock_Addr1=:SiteAddressBlock_Addr1"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2))
                                _insertCommand = _insertCommand & ",SiteAddressBlock_Addr2=:SiteAddressBlock_Addr2"
                            End If
                            ' This > "" test works the same as <> "": only non-empty text adds the
                            ' clause.
                            If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3))
                                _insertCommand = _insertCommand & ",SiteAddressBlock_Addr3=:SiteAddressBlock_Addr3"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4))
                                _insertCommand = _insertCommand & ",SiteAddressBlock_Addr4=:SiteAddressBlock_Addr4"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5))
                                _insertCommand = _insertCommand & ",SiteAddressBlock_Addr5=:SiteAddressBlock_Addr5"
                            End If
                            ' An empty UserData adds no clause, as with every other provider.
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", _tempInventorySite.UserData))
                                _insertCommand = _insertCommand & ",UserData=:UserData"
                            End If
                            ' Worked case: with TimeCreated empty and only Name set, the text goes
                            ' from UPDATE inventorysite Set ,Name=:Name to UPDATE inventorysite
                            ' Set Name=:Name.
                            _insertCommand = _insertCommand.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                            If _tempInventorySite.ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ListID", _tempInventorySite.ListID))
                                _insertCommand = _insertCommand & " WHERE ListID=:ListID"
                            End If
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsUpdated += 1
                    Else
                        _fieldNameCommand = ""
                        _fieldValueCommand = ""
                        ' The Oracle INSERT also omits empty fields. Its placeholders are
                        ' :names, for example ( ListID,Name ) VALUES ( :ListID,:Name ).
                        _insertCommand = "INSERT INTO inventorysite ( "
                        commandOracle = New OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If _tempInventorySite.ListID <> "" Then
                                ' The INSERT parameters are added in column order, which lines up
                                ' with the :name list for positional binding.
                                .Parameters.Add(New OracleParameter("ListID", _tempInventorySite.ListID))
                                _fieldNameCommand += "ListID"
                                _fieldValueCommand += ":ListID"
                            End If
                            If _tempInventorySite.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated)))
                                _fieldNameCommand += ",TimeCreated"
                                _fieldValueCommand += ",:TimeCreated"
                            End If
                            If _tempInventorySite.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified)))
                                _fieldNameCommand += ",TimeModified"
                                _fieldValueCommand += ",:TimeModified"
                            End If
                            If _tempInventorySite.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", _tempInventorySite.EditSequence))
                                _fieldNameCommand += ",EditSequence"
                                _fieldValueCommand += ",:EditSequence"
                            End If
                            If _tempInventorySite.Name <> "" Then
                                .Parameters.Add(New OracleParameter("Name", _tempInventorySite.Name))
                                _fieldNameCommand += ",Name"
                                _fieldValueCommand += ",:Name"
                            End If
                            If _tempInventorySite.IsActive <> "" Then
                                ' The INSERT, like the UPDATE, passes IsActive and IsDefaultSite
                                ' as their raw strings.
                                .Parameters.Add(New OracleParameter("IsActive", _tempInventorySite.IsActive))
                                _fieldNameCommand += ",IsActive"
                                _fieldValueCommand += ",:IsActive"
                            End If
                            If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID))
                                _fieldNameCommand += ",ParentSiteRef_ListID"
                                _fieldValueCommand += ",:ParentSiteRef_ListID"
                            End If
                            If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName))
                                _fieldNameCommand += ",ParentSiteRef_FullName"
                                _fieldValueCommand += ",:ParentSiteRef_FullName"
                            End If
                            If _tempInventorySite.IsDefaultSite <> "" Then
                                .Parameters.Add(New OracleParameter("IsDefaultSite", _tempInventorySite.IsDefaultSite))
                                _fieldNameCommand += ",IsDefaultSite"
                                _fieldValueCommand += ",:IsDefaultSite"
                            End If
                            If _tempInventorySite.SiteDesc <> "" Then
                                .Parameters.Add(New OracleParameter("SiteDesc", _tempInventorySite.SiteDesc))
                                _fieldNameCommand += ",SiteDesc"
                                _fieldValueCommand += ",:SiteDesc"
                            End If
                            If _tempInventorySite.Contact <> "" Then
                                .Parameters.Add(New OracleParameter("Contact", _tempInventorySite.Contact))
                                _fieldNameCommand += ",Contact"
                                _fieldValueCommand += ",:Contact"
                            End If
                            If _tempInventorySite.Phone <> "" Then
                                .Parameters.Add(New OracleParameter("Phone", _tempInventorySite.Phone))
                                _fieldNameCommand += ",Phone"
                                _fieldValueCommand += ",:Phone"
                            End If
                            If _tempInventorySite.Fax <> "" Then
                                .Parameters.Add(New OracleParameter("Fax", _tempInventorySite.Fax))
                                _fieldNameCommand += ",Fax"
                                _fieldValueCommand += ",:Fax"
                            End If
                            If _tempInventorySite.Email <> "" Then
                                .Parameters.Add(New OracleParameter("Email", _tempInventorySite.Email))
                                _fieldNameCommand += ",Email"
                                _fieldValueCommand += ",:Email"
                            End If
                            If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1))
                                _fieldNameCommand += ",SiteAddress_Addr1"
                                _fieldValueCommand += ",:SiteAddress_Addr1"
                            End If
                            If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2))
                                _fieldNameCommand += ",SiteAddress_Addr2"
                                _fieldValueCommand += ",:SiteAddress_Addr2"
                            End If
                            If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3))
                                _fieldNameCommand += ",SiteAddress_Addr3"
                                _fieldValueCommand += ",:SiteAddress_Addr3"
                            End If
                            If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4))
                                _fieldNameCommand += ",SiteAddress_Addr4"
                                _fieldValueCommand += ",:SiteAddress_Addr4"
                            End If
                            If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5))
                                _fieldNameCommand += ",SiteAddress_Addr5"
                                _fieldValueCommand += ",:SiteAddress_Addr5"
                            End If
                            If _tempInventorySite.SiteAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_City", _tempInventorySite.SiteAddress_City))
                                _fieldNameCommand += ",SiteAddress_City"
                                _fieldValueCommand += ",:SiteAddress_City"
                            End If
                            If _tempInventorySite.SiteAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_State", _tempInventorySite.SiteAddress_State))
                                _fieldNameCommand += ",SiteAddress_State"
                                _fieldValueCommand += ",:SiteAddress_State"
                            End If
                            If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode))
                                _fieldNameCommand += ",SiteAddress_PostalCode"
                                _fieldValueCommand += ",:SiteAddress_PostalCode"
                            End If
                            If _tempInventorySite.SiteAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddress_Country", _tempInventorySite.SiteAddress_Country))
                                _fieldNameCommand += ",SiteAddress_Country"
                                _fieldValueCommand += ",:SiteAddress_Country"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1))
                                _fieldNameCommand += ",SiteAddressBlock_Addr1"
                                _fieldValueCommand += ",:SiteAddressBlock_Addr1"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2))
                                _fieldNameCommand += ",SiteAddressBlock_Addr2"
                                _fieldValueCommand += ",:SiteAddressBlock_Addr2"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3))
                                _fieldNameCommand += ",SiteAddressBlock_Addr3"
                                _fieldValueCommand += ",:SiteAddressBlock_Addr3"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4))
                                _fieldNameCommand += ",SiteAddressBlock_Addr4"
                                _fieldValueCommand += ",:SiteAddressBlock_Addr4"
                            End If
                            If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5))
                                _fieldNameCommand += ",SiteAddressBlock_Addr5"
                                _fieldValueCommand += ",:SiteAddressBlock_Addr5"
                            End If
                            If _tempInventorySite.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", _tempInventorySite.UserData))
                                _fieldNameCommand += ",UserData"
                                _fieldValueCommand += ",:UserData"
                            End If
                            _insertCommand += _fieldNameCommand & " ) VALUES ( " & _fieldValueCommand & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = _insertCommand
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' gRowsAdded is shared across providers and counts each INSERT that
                        ' completed.
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' The SQL text is logged with the error, and the loop continues with the next
                ' record.
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & _tempInventorySite.ListID & ". " & _insertCommand & " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a QuickBooks response into sites and appends them to the given list. The flags
    ''' choose which response tag is read.
    ''' </summary>
    Private Sub WalkInventorySiteQueryRs(_inventorySiteList As List(Of InventorySite), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)

        Try
            ' A new document is built on each call, so nodes found here never refer to an earlier
            ' response.
            Dim _xmlDoc As New XmlDocument

            ' An empty _Response falls back to the global gResponse, which is what Populate
            ' and RefreshFromQB rely on.
            If _Response <> "" Then
                ' LoadXml throws on text that is not well-formed XML. The catch below logs it, and
                ' the list is left unchanged.
                _xmlDoc.LoadXml(_Response)
            Else
                _xmlDoc.LoadXml(gResponse)
            End If

            Dim _ResponseNodeList As XmlNodeList
            ' _AddRs wins over _ModRs when both are set. With neither set, the query response
            ' tag is used.
            If _AddRs Then
                _ResponseNodeList = _xmlDoc.GetElementsByTagName("InventorySiteAddRs")
            Else
                If _ModRs Then
                    _ResponseNodeList = _xmlDoc.GetElementsByTagName("InventorySiteModRs")
                Else
                    _ResponseNodeList = _xmlDoc.GetElementsByTagName("InventorySiteQueryRs")
                End If
            End If

            ' When the expected tag is missing, nothing is added and nothing is logged. For
            ' example, AddRs XML walked without the _AddRs flag yields no sites. The status tested
            ' next is the global gStatusCode from the caller's last status read, not a value taken
            ' from this XML.
            If _ResponseNodeList.Count > 0 Then

                ' Only the first matching response element is kept in gResponseNode.
                gResponseNode = _ResponseNodeList.Item(0)
                ' Convert.ToInt32 throws on a status code that is not numeric, and that lands
                ' in the catch below. A negative code adds no records.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' A path that starts with // searches the whole document from its root,
                    ' not only under gResponseNode. Every InventorySiteRet in the response is
                    ' therefore collected.
                    Dim _xmlNodeList As XmlNodeList = gResponseNode.SelectNodes("//InventorySiteRet")

                    Dim _iterator As Integer
                    ' Each InventorySiteRet is passed on in document order, and
                    ' WalkInventorySiteRet appends to the same list, so the list order follows the
                    ' XML.
                    For _iterator = 0 To _xmlNodeList.Count - 1
                        Dim _xmlNode As XmlNode = _xmlNodeList.Item(_iterator)
                        WalkInventorySiteRet(_xmlNode, _inventorySiteList)
                    Next

                End If
            End If

        Catch ex As Exception
            ' A parse failure keeps the records added before it. Callers that use First on the
            ' list then throw into their own catch.
            glog.LogEntry(gError, "Error Parsing InventorySite Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds one InventorySite from an InventorySiteRet node and appends it.
    ''' </summary>
    Private Sub WalkInventorySiteRet(InventorySiteRet As XmlNode, _inventorySiteList As List(Of InventorySite))

        Try

            ' A Nothing node adds nothing to the list.
            If InventorySiteRet Is Nothing Then
                Return
            End If

            ' A new object is made for each node, so each site added is independent of the others.
            Dim _tempInventorySite As New InventorySite

            ' Only elements present in the XML are copied. A missing element leaves the
            ' property at its default, and the populate routines then treat it as empty.
            With _tempInventorySite

                ' Each field runs SelectSingleNode twice, once to test and once to read. The ./
                ' path looks only at direct children of this InventorySiteRet, unlike the //
                ' search in the caller.
                If InventorySiteRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    ' ListID is kept as the exact text returned. The provider routines use it as
                    ' the only key for matching rows.
                    .ListID = InventorySiteRet.SelectSingleNode("./ListID").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Timestamps pass through DateTimeFromQBToDB before they are stored. The populate
                    ' routines later read them back with Convert.ToDateTime.
                    .TimeCreated = DateTimeFromQBToDB(InventorySiteRet.SelectSingleNode("./TimeCreated").InnerText)
                End If

                If InventorySiteRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    ' TimeModified goes through the same DateTimeFromQBToDB conversion as
                    ' TimeCreated.
                    .TimeModified = DateTimeFromQBToDB(InventorySiteRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                If InventorySiteRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    ' EditSequence is stored as received. On status 3200, ModRecords walks a ModRs
                    ' answer through this method and copies this value onto the record it resends.
                    .EditSequence = InventorySiteRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = InventorySiteRet.SelectSingleNode("./Name").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    ' IsActive is kept as the element's text. The Access, SQL Server and MySQL
                    ' routines later turn it into a Boolean, while Oracle passes the text itself.
                    .IsActive = InventorySiteRet.SelectSingleNode("./IsActive").InnerText
                End If

                ' Nested reference and address fields are read only when their parent element
                ' exists.
                If InventorySiteRet.SelectSingleNode("./ParentSiteRef") IsNot Nothing Then
                    ' ParentSiteRef_ListID and ParentSiteRef_FullName are read independently, so a
                    ' reference carrying only one of them fills only that property.
                    If InventorySiteRet.SelectSingleNode("./ParentSiteRef/ListID") IsNot Nothing Then
                        .ParentSiteRef_ListID = InventorySiteRet.SelectSingleNode("./ParentSiteRef/ListID").InnerText
                    End If
                    If InventorySiteRet.SelectSingleNode("./ParentSiteRef/FullName") IsNot Nothing Then
                        .ParentSiteRef_FullName = InventorySiteRet.SelectSingleNode("./ParentSiteRef/FullName").InnerText
                    End If
                End If

                If InventorySiteRet.SelectSingleNode("./IsDefaultSite") IsNot Nothing Then
                    .IsDefaultSite = InventorySiteRet.SelectSingleNode("./IsDefaultSite").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./SiteDesc") IsNot Nothing Then
                    .SiteDesc = InventorySiteRet.SelectSingleNode("./SiteDesc").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./Contact") IsNot Nothing Then
                    .Contact = InventorySiteRet.SelectSingleNode("./Contact").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./Phone") IsNot Nothing Then
                    .Phone = InventorySiteRet.SelectSingleNode("./Phone").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./Fax") IsNot Nothing Then
                    .Fax = InventorySiteRet.SelectSingleNode("./Fax").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./Email") IsNot Nothing Then
                    .Email = InventorySiteRet.SelectSingleNode("./Email").InnerText
                End If

                If InventorySiteRet.SelectSingleNode("./SiteAddress") IsNot Nothing Then
                    ' Address lines are read only under SiteAddress. Missing lines stay at their
                    ' default and are written as NULL on UPDATE by all providers except Oracle.
                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Addr1") IsNot Nothing Then
                        .SiteAddress_Addr1 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr1").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Addr2") IsNot Nothing Then
                        .SiteAddress_Addr2 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr2").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Addr3") IsNot Nothing Then
                        .SiteAddress_Addr3 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr3").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Addr4") IsNot Nothing Then
                        .SiteAddress_Addr4 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr4").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Addr5") IsNot Nothing Then
                        .SiteAddress_Addr5 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr5").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/City") IsNot Nothing Then
                        .SiteAddress_City = InventorySiteRet.SelectSingleNode("./SiteAddress/City").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/State") IsNot Nothing Then
                        .SiteAddress_State = InventorySiteRet.SelectSingleNode("./SiteAddress/State").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/PostalCode") IsNot Nothing Then
                        .SiteAddress_PostalCode = InventorySiteRet.SelectSingleNode("./SiteAddress/PostalCode").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddress/Country") IsNot Nothing Then
                        .SiteAddress_Country = InventorySiteRet.SelectSingleNode("./SiteAddress/Country").InnerText
                    End If

                End If

                If InventorySiteRet.SelectSingleNode("./SiteAddressBlock") IsNot Nothing Then
                    ' SiteAddressBlock is read field by field in the same way as SiteAddress, but
                    ' only its five address lines are taken.
                    If InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr1") IsNot Nothing Then
                        .SiteAddressBlock_Addr1 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr1").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr2") IsNot Nothing Then
                        .SiteAddressBlock_Addr2 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr2").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr3") IsNot Nothing Then
                        .SiteAddressBlock_Addr3 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr3").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr4") IsNot Nothing Then
                        .SiteAddressBlock_Addr4 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr4").InnerText
                    End If

                    If InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr5") IsNot Nothing Then
                        .SiteAddressBlock_Addr5 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr5").InnerText
                    End If

                End If

            End With

            ' The site is added only when no exception occurred above. Because the catch is
            ' inside this method, a bad record drops just that one site and the caller's loop
            ' goes on.
            _inventorySiteList.Add(_tempInventorySite)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' The error is logged under a fixed source name, not gMyName.
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try

    End Sub
End Class
