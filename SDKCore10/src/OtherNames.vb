' Moves OtherName list records between QuickBooks and a relational database in both directions.
' Populate and RefreshFromQB query QuickBooks, parse the qbXML reply through WalkOtherNameQueryRs
' and WalkOtherNameRet into otherNameList, and SendResponseToDatabase writes that list to Access,
' SQL Server or Azure, MySQL or Oracle as per-record updates or inserts keyed by ListID. UpdateQB
' goes the other way: it loads rows marked refresh, update, add or delete into otherNameListToUpd
' and sends one QuickBooks request per row, optionally writing the reply back to the database.
' Most state lives in module-level globals such as gResponse, gStatusCode, gStatusMessage and
' gCancel. Each request helper sets them and the next step reads them, so the calls must run in
' the order shown.
Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports DataProcessingBlocks

''' <summary>
''' Holds the OtherName table's constants, two working lists and the entry points
''' GetOtherName_NamesFromQB, Populate, RefreshFromQB and UpdateQB. Apart from those lists, it keeps
''' its state in globals imported from Module_SDKCore, such as gResponse, gStatusCode, gCancel and
''' the record counters. Two instances running at the same time would therefore share and overwrite
''' that state.
''' </summary>
Public Class OtherNames
    ''' <summary>
    ''' TableNameQB names the table in QuickBooks requests, response parsing and NewError records.
    ''' TableNameDB goes to the database helpers such as DeleteListRecordFromDB and
    ''' SetOperationFieldListID. The SQL text in the four populate routines spells othername
    ''' literally instead of using TableNameDB, so changing this constant alone does not change
    ''' those statements.
    ''' </summary>
    Public Const TableNameQB As String = "OtherName"
    Public Const TableNameDB As String = "othername"
    ''' <summary>
    ''' EnumTableName travels with TableNameQB into the QuickBooks request helpers: record count,
    ''' full query, refresh query, deleted-list query and query by ListID. Each of these helpers
    ''' takes both forms of the table name.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.OtherName

    ''' <summary>
    ''' Capability flags for the OtherName table; all five are True.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Working list shared by parsing and writing: WalkOtherNameQueryRs appends parsed records to
    ''' it, and each populate routine writes every record it holds. Every public read path, and each
    ''' single-record write-back in UpdateQB, replaces it with a new list before filling it. A list
    ''' returned earlier by GetOtherName_NamesFromQB is therefore not changed by later calls, but
    ''' this field no longer points to it.
    ''' </summary>
    Public otherNameList As New List(Of OtherName)                     'iList<IDTO> 
    ''' <summary>
    ''' Rows read from the database for UpdateQB, appended in the order refresh, update, add,
    ''' delete. UpdateQB processes them in that same order, so every refresh row is handled before
    ''' any add row.
    ''' </summary>
    Public otherNameListToUpd As New List(Of OtherName)                     'iList<IDTO> 

    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' StatusEvent carries a progress text. RecordEvent carries a count so far and its total, for
    ''' example 3 of 5 records sent. CancelEvent is raised each time a step finds gCancel set, just
    ''' before that step returns early.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Fetches only the Name element of each OtherName from QuickBooks and returns the parsed
    ''' records without writing to the database. Every path returns otherNameList except status code
    ''' -1, which returns a separate empty list. On cancellation, an empty reply, an unsupported
    ''' table or an exception, the result can be empty, so callers cannot tell a failure from an
    ''' empty table by the result alone.
    ''' </summary>
    Public Function GetOtherName_NamesFromQB() As List(Of OtherName)
        Dim lFieldsList As New List(Of String)

        Try
            ' Reset before any request, so that an early return on cancel hands back an empty list
            ' instead of records left from an earlier call.
            otherNameList = New List(Of OtherName)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' In a single-line If, every statement joined by ':' belongs to the Then part. The
            ' event is raised and the method returns only when gCancel is True, and every
            ' cancellation check in this class uses this form.
            If gCancel Then RaiseEvent CancelEvent() : Return otherNameList
            ' Sets gRetCount for the table. A value of "0" skips the whole query block, and
            ' control drops to the status-message checks after it. Those checks log a warning or
            ' an error and still return the empty list.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            'is supported?
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving OtherNames name...")
                If gCancel Then RaiseEvent CancelEvent() : Return otherNameList

                ' Only Name is listed, and it is sent with the IncludeRetElement tag, so the reply
                ' carries just that element for each record. WalkOtherNameRet then finds no
                ' ListID, times or address elements and leaves those fields at their defaults.
                lFieldsList.Add("Name")

                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", lFieldsList)

                RaiseEvent StatusEvent("QuickBooks Queried: OtherNames name retrieved")

                If gCancel Then RaiseEvent CancelEvent() : Return otherNameList

                ' An empty gResponse means the request produced no reply text. The logged message
                ' is whatever the send helper left in gStatusMessage, and the returned list is
                ' still empty because parsing has not run.
                If gResponse = "" Then
                    glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                    Return otherNameList
                End If

                ' Reads the status of the reply in gResponse into the global status fields. The
                ' checks below and the parse all depend on gStatusCode as set here, so this call
                ' must come before them.
                GetAttributes(TableNameQB)

                ' Status -1 returns a new empty list instead of otherNameList. Codes other than -1
                ' and 0 fall out of this block to the message checks below.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                    Return New List(Of OtherName)
                End If

                ' Only status 0 parses the reply. WalkOtherNameQueryRs reads gResponse because no
                ' response string is passed, and it appends into otherNameList, which was emptied
                ' at the start.
                If gStatusCode = "0" Then
                    WalkOtherNameQueryRs(otherNameList)
                    Return otherNameList
                End If
            End If

            ' The status message is compared as an exact string. This wording is treated as an
            ' empty or unsupported table and logged as a warning. Any other text, including an
            ' empty message, is logged as an error, and both cases return the list unchanged.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error GetOtherName_NamesFromQB  OtherName   Table. " & gStatusMessage, gMyName, False)
            End If

            Return otherNameList

        Catch ex As Exception
            ' Exceptions are logged, recorded through NewError under this method's name, and the
            ' list is returned as it stood when the exception occurred.
            glog.LogEntry(gError, "Error GetOtherName_NamesFromQB OtherName  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetOtherName_NamesFromQB", ex.Message, "")

            Return otherNameList
        End Try
    End Function

#Region "Public Functions Populate, RefreshFromQB, RemoveFromQB, UpdateQB"
    ''' <summary>
    ''' Full load of the OtherName table from QuickBooks into the database: count check, full query,
    ''' parse, table preparation by the append settings, connection, then one write per record.
    ''' Returns False on cancellation, an empty reply, status -1, a failed connection or an
    ''' exception, and True after the records are sent. A count of "0", or a non-zero status other
    ''' than -1, also ends in True after a warning, so True does not mean rows were written.
    ''' </summary>
    Public Function Populate() As Boolean
        Try

            glog.LogEntry(gInfo, "Populating OtherName Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating OtherName Table.")
            ' gRecordSent counts records handed to the database in this run. It is zeroed here and
            ' again just before the write, because the populate routines increment it once per
            ' record and report it through RecordEvent.
            gRecordSent = 0

            ' Emptied before the query so that a cancel or failure leaves no stale records for a
            ' later SendResponseToDatabase to write.
            otherNameList = New List(Of OtherName)


            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then RaiseEvent CancelEvent() : Return False
            ' Same count check as in GetOtherName_NamesFromQB. A gRetCount of "0" bypasses the
            ' query and the database entirely, and the method ends in the warning branch below,
            ' returning True.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            'is supported?
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                ' Sends the full query for the table. The checks that follow read the reply from
                ' gResponse and its status text from gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)
                '(Action: None) -> (Outcome: Nodata Status:'false) -> (Message: No New records To send >> No QB Response message.)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                ' Nothing has been sent to the database yet, so returning False here leaves the
                ' table as it was before Populate started. Clearing or recreating the table
                ' happens only after a status-0 parse.
                If gResponse = "" Then
                    glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' Status -1 is treated as a failed query and stops before any table preparation.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Status 0 is the only path that writes. Parsing comes before table preparation,
                ' so a reply holding no OtherNameRet elements still gets the table cleared or
                ' recreated, and the table is then left empty.
                If gStatusCode = "0" Then
                    '    '(Action: update - Outcome: updated - Status:'true - Message: 5 record(s) populated to database.)
                    TracePopulateSave(TableNameQB, "")

                    ' Parses gResponse into otherNameList. Parse errors are caught inside
                    ' WalkOtherNameQueryRs and WalkOtherNameRet, so this call does not throw and
                    ' the list may hold fewer records than the reply.
                    WalkOtherNameQueryRs(otherNameList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then RaiseEvent CancelEvent() : Return False

                    ' gtotalRecord is the total that the populate routines report with
                    ' RecordEvent. For 40 parsed records, the events run from (1, 40) to (40, 40).
                    gtotalRecord = otherNameList.Count
                    gRecordSent = 0

                    ' Table preparation runs only in delete mode (gAppendData "del") with
                    ' gTableHasRecords False. With gCreateTablesFromScratch the table is recreated
                    ' through CreateTable; otherwise its rows are removed through
                    ' DeleteRecordFromDB. When gAppendData is empty or gTableHasRecords is True,
                    ' existing rows stay, and the count query in the populate routine decides per
                    ' ListID between update and insert.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after table preparation and before writing. The
                    ' populate routines set the module-level connection (oConnAccess, oConnSQL,
                    ' oConnMySQL or oConnOracle) on their commands and execute without opening it
                    ' themselves. On failure, CancelEvent is raised as well as returning False.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating OtherName Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent() : Return False
                    End If

                    ' Per-record database errors are caught and logged inside the populate
                    ' routines, so reaching the return below means the pass ran, not that every
                    ' row was stored. gRowsAdded and gRowsUpdated count only the statements that
                    ' executed.
                    SendResponseToDatabase()
                    Return True
                End If
            End If


            ' Reached when the count was "0", or when the status was neither 0 nor -1. Both
            ' branches log a warning and return True, so a missing or unsupported table does not
            ' fail the overall run; only the log text differs.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate OtherName Table. " & gStatusMessage, gMyName, False)
                Return True
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating OtherName  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Incremental load from QuickBooks: applies deleted-list entries first, then requests changed
    ''' records through SendRequestToQB_RefreshOperation and writes them with the same routines as
    ''' Populate. Unlike Populate, it runs no count check, no table preparation and no
    ''' OpenDatabaseConnection, so the backend connection must already be open when it writes.
    ''' Returns True only when changes were written. No changes, errors and cancellation all return
    ''' False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing OtherName Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing OtherName Table.")
            gRecordSent = 0

            otherNameList = New List(Of OtherName)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' Deletions are handled before the change query. HandlesDeletedListFromQB sends its
            ' own request and leaves its reply in the same globals, which the change request below
            ' replaces, so the checks after this point see only the change reply. Its errors are
            ' caught inside it and do not stop the refresh.
            HandlesDeletedListFromQB()

            ' Requests the records for this refresh run and leaves the reply in gResponse. When
            ' nothing matches, the no-match status message is handled further down as an unchanged
            ' table.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            '(Action: None) -> (Outcome: Nodata Status:'false) -> (Message: No New records To send >> No QB Response message.)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            
            ' An empty reply returns False before parsing; deletions already applied above stay
            ' applied.
            If gResponse = "" Then
                glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' Status 0 parses and writes without any table preparation. Each record goes through
            ' the count query in the populate routine when its gate holds, so changed records
            ' update their existing rows and new ones are inserted.
            If gStatusCode = "0" Then
                '    '(Action: update - Outcome: updated - Status:'true - Message: 5 record(s) populated to database.)
                TraceRefreshSave(TableNameQB)

                WalkOtherNameQueryRs(otherNameList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                ' Same counter setup as in Populate: gtotalRecord is the number of changed records
                ' parsed, and gRecordSent restarts at 0 for RecordEvent.
                gtotalRecord = otherNameList.Count
                gRecordSent = 0
               
                ' Writes through the module-level connection of the configured backend; this
                ' method never calls OpenDatabaseConnection.
                SendResponseToDatabase()
                Return True

            End If

            ' Here the no-match message means no records changed and is logged as information. The
            ' method still returns False for it, just as for errors, so False alone does not tell
            ' "no changes" from a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "OtherName table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            Else
                ' A second, table-prefixed form of the no-match message is also logged as
                ' information. Any other message is logged as an error, and every branch here
                ' returns False.
                If gStatusMessage = "OtherName table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If

                glog.LogEntry(gError, "Error Refreshing OtherName table. " & gStatusMessage, gMyName, False)
                Return False
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing OtherName table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Queries QuickBooks for this table's deleted list entries and, on status 0, parses them into
    ''' the shared gListDeletedRetList. Two independent settings then act on that list.
    ''' gDeleteDeletedRecordsFromDatabase removes matching othername rows by ListID, and
    ''' gSendDeletedRecordsToDatabase records each entry through SendListDeletedRecordsToDatabase.
    ''' With both set, all removals run before any entry is recorded. Errors are logged and recorded
    ''' with NewError but not rethrown.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' Sets gStatusCode from the deleted-list reply. A non-zero code skips both actions
            ' below without logging anything.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Both loops below read gListDeletedRetList after this parse.
                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' wasDeleted is declared once before the loop and passed to each
                    ' DeleteListRecordFromDB call. It is read right after the call to decide
                    ' whether that entry is logged with its PrintData text.
                    Dim wasDeleted As Boolean = True
                    For Each _listDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, _listDeletedRet.ListID, wasDeleted)
                        If wasDeleted Then glog.LogEntry(gInfo, _listDeletedRet.PrintData, "ListDeleted", False)
                    Next
                End If


                ' Independent of the deletion flag above, so deleted entries can be recorded
                ' without their rows being removed.
                If gSendDeletedRecordsToDatabase Then
                    For Each _listDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_listDeletedRet)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB OtherName table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Pushes pending database changes for OtherName to QuickBooks. It loads the rows from four
    ''' queries (refresh, update, add, delete) into otherNameListToUpd, then dispatches each row by
    ''' its Operation text to RefreshRecords, ModRecords, AddRecords or DeleteRecords. Each handler
    ''' logs and records its own failures, so one bad row does not stop the rest. Returns False only
    ''' on cancellation or an exception outside the per-row loop, and True otherwise, even when rows
    ''' failed.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim _requestID As Integer
        Dim _tempOtherName As OtherName

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. OtherName table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. OtherName table.")
            gRecordSent = 0

            ' Request IDs start at 1 and rise by one per row in list order, whatever the row's
            ' operation and whether it failed. With rows [refresh, add, update], the add is built
            ' with ID 2 and the update with ID 3. Only AddRecords and ModRecords put the ID into a
            ' request header.
            _requestID = 1
            ' These lists collect request and response pairs keyed by ListID across the whole run.
            ' They are replaced here, so entries from an earlier UpdateQB call are dropped.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            otherNameListToUpd = New List(Of OtherName)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' Each reader is assigned to the shared dataReaderObject and closed before the next
            ' query reuses the variable. A query returning Nothing adds no rows for that
            ' operation, and the next query still runs.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject Is Nothing = False Then
                Do While dataReaderObject.Read()
                    _tempOtherName = New OtherName
                    ' Fills the record from the current reader row. The Operation value compared
                    ' below is not assigned anywhere else in this class.
                    _tempOtherName.SetDataFromDB(dataReaderObject)
                    otherNameListToUpd.Add(_tempOtherName)
                Loop
                dataReaderObject.Close()
            End If


            ' Rows to modify are appended after the refresh rows. Only the query differs between
            ' the four blocks; the record type and the loading are the same.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject Is Nothing = False Then
                Do While dataReaderObject.Read()
                    _tempOtherName = New OtherName
                    _tempOtherName.SetDataFromDB(dataReaderObject)
                    otherNameListToUpd.Add(_tempOtherName)
                Loop
                dataReaderObject.Close()
            End If

            ' Rows to add follow the rows to modify.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject Is Nothing = False Then
                Do While dataReaderObject.Read()
                    _tempOtherName = New OtherName
                    _tempOtherName.SetDataFromDB(dataReaderObject)
                    otherNameListToUpd.Add(_tempOtherName)
                Loop
                dataReaderObject.Close()
            End If

            ' Rows to delete come last in the list and are therefore sent to QuickBooks after
            ' every add and modify.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject Is Nothing = False Then
                Do While dataReaderObject.Read()
                    _tempOtherName = New OtherName
                    _tempOtherName.SetDataFromDB(dataReaderObject)
                    otherNameListToUpd.Add(_tempOtherName)
                Loop
                dataReaderObject.Close()
            End If

            ' A single cancellation check after loading, before any request is sent to QuickBooks.
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' The per-operation totals come from gTableList, looked up through gCurrentTableNameDB
            ' instead of TableNameDB, so they describe whichever table that global names.
            ' DeleteRecords, AddRecords and ModRecords report them as the totals in RecordEvent.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount


            For Each _tempOtherName In otherNameListToUpd
                Try
                    ' Set before dispatch because the handlers read these globals instead of the
                    ' record. RefreshRecords sends gIDKEYUpdating as the ListID to query, every
                    ' handler tags NewError records with it, and write-backs copy gUserData onto
                    ' the record parsed from QuickBooks.
                    gIDKEYUpdating = _tempOtherName.ListID
                    gUserData = _tempOtherName.UserData

                    ' The four tests are separate Ifs, but Operation holds one value, so at most
                    ' one handler runs per row. A row whose Operation matches none of the four
                    ' runs no handler but still uses up a request ID.
                    If _tempOtherName.Operation = "delete" Then
                        DeleteRecords(_tempOtherName)
                    End If

                    If _tempOtherName.Operation = "add" Then
                        AddRecords(_tempOtherName, _requestID)
                    End If

                    If _tempOtherName.Operation = "update" Then
                        ModRecords(_tempOtherName, _requestID)
                    End If

                    If _tempOtherName.Operation = "refresh" Then
                        RefreshRecords(_tempOtherName)
                    End If

                    _requestID += 1

                Catch ex As Exception
                    ' Anything that escapes a handler is logged with the row's ListID and recorded
                    ' under gIDKEYUpdating. The request ID is still advanced so later rows keep
                    ' their positions, and Continue For moves to the next row, skipping the
                    ' cancellation check below.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks OtherName table. ListID:" & _tempOtherName.ListID & ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Cancellation is checked after each row. Rows already handled stay sent to
                ' QuickBooks, and the trace call below is skipped.
                If gCancel Then RaiseEvent CancelEvent() : Return False

            Next



            ' Runs once, and only after the loop has visited every row without cancellation.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks OtherName table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "Private Functions Update to QB"
    ''' <summary>
    ''' Re-reads one record from QuickBooks by the ListID in gIDKEYUpdating, writes it to the
    ''' database through SendResponseToDatabase and marks the row "Refreshed". The parameter is used
    ''' only in the exception message, so gIDKEYUpdating must hold the row's ListID beforehand, as
    ''' UpdateQB arranges. Neither success nor failure adds to gRequestXmlList or gResponseXmlList.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempOtherName As OtherName)

        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return

            ' GetAttributes below reads the reply from gResponse and sets the severity and message
            ' that decide success.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)


            GetAttributes(TableNameQB)
            ' Success means a severity other than "Error" and a non-empty reply. A warning
            ' severity therefore still counts as success, and the status code itself is not
            ' checked here.
            If (gStatusSeverity <> "Error" And gResponse <> "") Then
                ' Replaced so that SendResponseToDatabase writes only this one record. If the
                ' reply held no OtherNameRet, First throws InvalidOperationException, the Catch
                ' below logs and records it, and nothing is written.
                otherNameList = New List(Of OtherName)
                WalkOtherNameQueryRs(otherNameList, gResponse)
                ' WalkOtherNameRet never reads UserData from the reply, so the row's database
                ' value is copied back before writing. Without it the update would skip the
                ' UserData column and an insert would leave it unset.
                otherNameList.First.UserData = gUserData
                SendResponseToDatabase()

                ' gOperationResult is assigned before SetOperationFieldListID, which receives only
                ' the table and a ListID. Every operation-field update in this class follows that
                ' pattern.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, otherNameList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")

            Else
                ' For the no-match message a warning is logged first. The error line and the
                ' NewError record below follow in every failure case, so that message produces
                ' both.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database OtherName Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. OtherName table. ListID:" & _tempOtherName.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub
    ''' <summary>
    ''' Deletes one record from QuickBooks by its ListID and, when gRefreshDatabase is set, removes
    ''' the matching database row too. In trial mode it returns before any request, leaving the row
    ''' and its operation field untouched and adding nothing to the request and response lists. Each
    ''' delete that is actually sent adds one pair to those lists, whether it succeeded or not.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempOtherName As OtherName)

        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return


            ' After this call, the code below reads the reply from gResponse, any QuickBooks error
            ' text from gResponseQBError, and the status from gStatusCode.
            DeleteListRecordFromQB(_tempOtherName.ListID, TableNameQB)
            ' Logged before the status check, so failed deletes are kept too. The response entry
            ' joins the reply and any QuickBooks error text into one string.
            gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))


            ' Success here is status code "0" exactly, which is stricter than the severity test in
            ' AddRecords and ModRecords. Any non-zero code, including one with warning severity,
            ' takes the error branch.
            If gStatusCode = "0" Then
                '    '(Action: update - Outcome: updated - Status:'true - Message: 5 record(s) populated to database.)

                gRecordDeleted += 1
                ' gRecordDeleted is incremented only on success and reported against
                ' gRecordDeleteCount. If the counter started the run at 0, the second successful
                ' delete out of 4 pending raises RecordEvent(2, 4).
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempOtherName.ListID, gMyName, False)
                ' With gRefreshDatabase off, the row stays in the database after QuickBooks
                ' deletes it, and its operation field is not updated on this path.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempOtherName.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempOtherName.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If


            Else

                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)

                ' The flag check below is a single-line If, so the "Error" assignment and the
                ' operation-field update happen only when gSetOperationFieldToResult is set.
                ' Otherwise the failed row keeps its operation field as it was.
                glog.LogEntry(gError, "Error deleting record. Table: OtherName. Record: " & _tempOtherName.ListID & ". " & gStatusMessage, gMyName, False)

                'If the parameter is on, set OperationSuccess to the error message
                If gSetOperationFieldToResult Then gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' Exceptions are logged with the row's ListID and recorded with NewError, and the
            ' operation field is not updated. If the throw came before the lists were appended,
            ' the row has no request or response entry.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. OtherName table. ListID:" & _tempOtherName.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Creates one QuickBooks record from a database row in three gated stages.
    ''' CheckBeforeSend_AddRq validates the row, BuildXml_AddRq writes the request body between a
    ''' header carrying _requestID and a footer, and NewSendRequest sends it. An empty string from
    ''' the check or the builder means success; any other text is the error to record. Every outcome
    ''' leaves one request and response pair in the logs.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempOtherName As OtherName, ByVal _requestID As Integer)

        Try
            Dim buildResult As String
            Dim checkBeforeSend As String

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return


            buildResult = ""
            checkBeforeSend = ""




            checkBeforeSend = _tempOtherName.CheckBeforeSend_AddRq
            If checkBeforeSend = "" Then

                ' Header, record body and footer are produced in this order before the send. The
                ' header carries the table name and this row's request ID.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                buildResult = _tempOtherName.BuildXml_AddRq
                If buildResult = "" Then

                    BuildXmlTableFooterAddRq(TableNameQB)

                    ' Unlike the other QuickBooks helpers used in this class, this send assigns
                    ' the reply to gResponse directly.
                    gResponse = gXmlBuilder.NewSendRequest()

                    ' Reads status, severity, message and any QuickBooks error text from the
                    ' OtherNameAddRs reply into the globals read below.
                    GetAttributesFromAddRs(TableNameQB)

                    ' A provisional result: "Error" when there is QuickBooks error text, otherwise
                    ' the severity text itself. The success path overwrites it with "Added" and
                    ' the failure path with "Error". It survives only when the add succeeded with
                    ' gRefreshDatabase and gSetOperationFieldToResult both off, and then no
                    ' operation field is written anyway.
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    ' Logged under the ListID the row had in the database, before the result is
                    ' checked, so every sent add leaves exactly one pair.
                    gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))


                    ' Counted only for adds that succeeded, before RecordEvent reports it.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        If gRefreshDatabase Then
                            ' With gRefreshDatabase on, the row is deleted by the ListID it had in
                            ' the database. The record parsed from the OtherNameAddRs reply is
                            ' then inserted with the ListID QuickBooks returned, and the operation
                            ' field is set through that returned ListID, because the old one no
                            ' longer exists in the table.
                            DeleteListRecordFromDB(TableNameDB, _tempOtherName.ListID, False)
                            otherNameList = New List(Of OtherName)
                            ' _AddRs True makes the parse read the OtherNameAddRs element instead
                            ' of OtherNameQueryRs.
                            WalkOtherNameQueryRs(otherNameList, gResponse, True)

                            ' If the reply held no OtherNameRet, First throws after the old row
                            ' was already deleted. The Catch logs it and nothing is inserted.
                            otherNameList.First.UserData = gUserData
                            SendResponseToDatabase()

                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, otherNameList.First.ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            ' Without the database refresh, the row is marked "Added" through its
                            ' existing ListID. Both statements sit in the single-line If, so this
                            ' happens only when gSetOperationFieldToResult is set.
                            If gSetOperationFieldToResult Then gOperationResult = "Added" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                        End If

                    Else
                        ' A failed add marks the row "Error" unconditionally. The validation
                        ' failure further down marks it only when gSetOperationFieldToResult is
                        ' set.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)

                        glog.LogEntry(gError, "Error adding record. Table: OtherName. " & gStatusMessage, gMyName, False)

                        gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If


                Else
                    ' The builder has logged and recorded its error. The row is marked like a
                    ' failed add, and the builder's message is stored as the response.
                    gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                    ' Nothing was sent, so the builder's message takes the place of a QuickBooks
                    ' reply in the response log.
                    gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, buildResult))
                    gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' Validation failed before this call wrote any header, so the request entry holds
                ' whatever gXmlBuilder.GetXmlRequest returns at this point. The response entry
                ' holds the validation message.
                gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, checkBeforeSend))
                glog.LogEntry(gError, "OtherName table. ListID: " & _tempOtherName.ListID & ". Error . " & checkBeforeSend, gMyName, False)
                'If the parameter is on, set OperationSuccess to the error message
                If gSetOperationFieldToResult Then gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                NewError(TableNameQB, "AddRecords", checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Exceptions, including First on an empty parse result, are logged with the row's
            ' ListID and recorded. The row's operation field stays as it was when the throw
            ' happened.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. OtherName table. ListID:" & _tempOtherName.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub
    ''' <summary>
    ''' Modifies one QuickBooks record from a database row, using the same validate, build and send
    ''' stages as AddRecords. A status of 3200 makes it read the current EditSequence from the reply
    ''' and resend. On success it queries the record again by ListID and, with gRefreshDatabase,
    ''' writes that full record to the database. When the follow-up query also succeeds, the logs
    ''' get two request and response pairs: one for the modify and one for the query.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempOtherName As OtherName, ByVal _requestID As Integer)

        Try
            Dim buildResult As String
            Dim checkBeforeSend As String
            Dim _listID As String

            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return


            buildResult = ""
            checkBeforeSend = ""

            checkBeforeSend = _tempOtherName.CheckBeforeSend_ModRq
            If checkBeforeSend = "" Then
' Retry point. Each pass rebuilds the header and body from the record, so the EditSequence copied
' in after a 3200 reply goes into the next request. Validation is not repeated, and control
' returns here every time the status is 3200.
RetryOtherNameMod:

                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                buildResult = _tempOtherName.BuildXml_ModRq

                If buildResult = "" Then
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()

                    GetAttributesFromModRs(TableNameQB)
                    ' Status 3200 is handled as a stale EditSequence. Example: the row holds an
                    ' EditSequence that QuickBooks has since replaced, so the first send gets
                    ' 3200. The record in OtherNameModRs supplies the current value, and the
                    ' second send uses it. The parse is not blocked by the status, because
                    ' WalkOtherNameQueryRs accepts any code of 0 or above.
                    If gStatusCode = "3200" Then
                        'EditSequence is not the good one
                        'asking for a new Editsequence
                        Dim _tempOtherNameRetList As New List(Of OtherName)
                        ' _ModRs True reads the OtherNameModRs element. If it holds no
                        ' OtherNameRet, First throws, and the Catch below ends the modify with
                        ' nothing added to the request and response lists.
                        WalkOtherNameQueryRs(_tempOtherNameRetList, gResponse, False, True)
                        _tempOtherName.EditSequence = _tempOtherNameRetList.First.EditSequence

                        GoTo RetryOtherNameMod

                    End If

                    ' Provisional result, as in AddRecords. The success path overwrites it with
                    ' "Updated" and the modify-failure path with "Error".
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    ' First pair, logged under the row's database ListID for the modify request
                    ' and its reply, whether the modify succeeded or not.
                    gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))

                    ' Counted once per modify that succeeded after the 3200 retry, before
                    ' RecordEvent reports it.
                    'at this point I have to set _listID
                    If (gStatusSeverity <> "Error" And gResponse <> "") Then
                        ' Counted as soon as the modify succeeds, before the follow-up query, so a
                        ' later failure of that query does not undo the count.
                        gRecordUpdated += 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                        ' The ListID is taken from the OtherNameModRs reply here, because the
                        ' follow-up request below replaces gResponse and the modify reply is gone
                        ' after that.
                        otherNameList = New List(Of OtherName)
                        WalkOtherNameQueryRs(otherNameList, gResponse, False, True)
                        _listID = otherNameList.First.ListID
                        'do I have to refresh from QuickBooks?
                        SendRequestToQB_ListID(TableNameQB, EnumTableName, _listID)

                        GetAttributes(TableNameQB)
                        If (gStatusSeverity <> "Error" And gResponse <> "") Then

                            ' Set before the branch, so both the refresh path and the flag-gated
                            ' path below use "Updated".
                            gOperationResult = "Updated"

                            ' With gRefreshDatabase, the queried record replaces otherNameList and
                            ' is written through the upsert routines. The operation field is then
                            ' set through the ListID from the reply.
                            If gRefreshDatabase Then
                                otherNameList = New List(Of OtherName)
                                WalkOtherNameQueryRs(otherNameList, gResponse)
                                otherNameList.First.UserData = gUserData
                                SendResponseToDatabase()

                                SetOperationFieldListID(TableNameDB, _listID)

                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' Without the database refresh, the row is marked through its
                                ' database ListID, and only when gSetOperationFieldToResult is
                                ' set.
                                If gSetOperationFieldToResult Then gOperationResult = "Updated" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                            End If

                            ' Second pair, logged under the ListID from the reply after any
                            ' database write, and only when the follow-up query succeeded.
                            gRequestXmlList.Add(Tuple.Create(_listID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(_listID, gResponse & gResponseQBError))

                        Else
                            ' The modify is already applied in QuickBooks and counted at this
                            ' point. A failed follow-up only skips the database write, logs an
                            ' error and records it with NewError under "Refreshing database".
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Refreshing database OtherName Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                        End If

                    Else
                        ' The modify itself failed, so the row is marked "Error" regardless of
                        ' gSetOperationFieldToResult.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)

                        glog.LogEntry(gError, "Error modifying record. Table: OtherName. " & gStatusMessage, gMyName, False)

                        gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                Else
                    ' The builder has logged and recorded its error. The row is marked like a
                    ' failed modify, and the builder's message is stored as the response.
                    gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, buildResult))
                    gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' Validation failed, so nothing was sent and no 3200 retry can happen. The
                ' response entry holds the validation message in place of a reply.
                gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, checkBeforeSend))

                glog.LogEntry(gError, "OtherName table. ListID: " & _tempOtherName.ListID & ". Error . " & checkBeforeSend, gMyName, False)
                'If the parameter is on, set OperationSuccess to the error message
                If gSetOperationFieldToResult Then gOperationResult = "Error" : SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
                NewError(TableNameQB, "ModRecords", checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            ' Exceptions are logged with the row's ListID and recorded. Any request and response
            ' pairs added before the throw stay in the lists.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. OtherName table. ListID:" & _tempOtherName.ListID & ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Private Update to Database"

    ' SendResponseToDatabase Used when updating to QuickBooks
    Private Sub SendResponseToDatabase()
        ' An exception escaping a populate routine is only logged here. It is not recorded with
        ' NewError and not passed on, so callers get no signal of a failed write from this call.
        Try
            ' Dispatches by backend. Azure shares the SQL Server path, and any other type
            ' writes nothing. Each routine writes the records in otherNameList.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access : AccessPopulate()
                Case DatabaseType.SQLServer : SQLServerPopulate()
                Case DatabaseType.Azure : SQLServerPopulate()
                Case DatabaseType.MySQL : MySQLServerPopulate()
                Case DatabaseType.Oracle : OraclePopulate()
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending OtherName Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every record in otherNameList to Access through OleDb on oConnAccess. For each record
    ''' it raises progress events, optionally counts existing rows with the same ListID, and then
    ''' builds a parameterized UPDATE or INSERT whose column list depends on which fields are
    ''' non-empty. A failure on one record is logged with its ListID and SQL text and recorded, and
    ''' the loop goes on. A cancel exits before the next record.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sSQLCmd As String = ""
        Dim sSQLCmd1 As String = ""
        Dim sSQLCmd2 As String = ""
        Dim sSQLCmd3 As String = ""

        ' rowcount is an Object because ExecuteScalar returns the count boxed. The comparison with
        ' 0 below is late-bound, which requires Option Strict Off. It is declared once for the
        ' whole loop and starts at 0.
        Dim rowcount As Object = 0

        For Each lOtherName As SDKCore10.OtherName In otherNameList

            Try
                ' Checked before each record, so a cancel leaves earlier records written and later
                ' ones untouched.
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                ' Incremented before the write, so gRecordSent counts records attempted, including
                ' those whose write fails below.
                gRecordSent += 1
                sSQLCmd1 = ""

                RaiseEvent StatusEvent("Sending to database: OtherName")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The count query runs when UserData is supported, when gAppendData is empty, or
                ' when the table already has records. Otherwise rowcount is never assigned in this
                ' call and stays 0, so every record is inserted without a lookup. For example, a
                ' "del" load with gTableHasRecords False and UserData unsupported inserts each
                ' record directly into the table Populate has just cleared or recreated.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' With OleDb, parameter names are labels only. Values bind by position, in the
                    ' order the parameters are added.
                    sSQLCmd = "SELECT COUNT(*) FROM othername WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(sSQLCmd, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", lOtherName.ListID)
                    rowcount = commandAccess.ExecuteScalar()
                End If
                ' A positive count updates the existing row with this ListID, and zero inserts a
                ' new one. If several rows shared the ListID, the WHERE clause would update all of
                ' them.
                If rowcount > 0 Then
                    'update
                    sSQLCmd1 = "UPDATE othername Set "
                    commandAccess = New OleDb.OleDbCommand

                    ' Parameters are added in the order their placeholders appear in the text,
                    ' with @ListID last to match the WHERE clause at the end. Because OleDb binds
                    ' by position, moving one Add without moving its SET entry would put values
                    ' into the wrong columns.
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only SET entry written without a leading comma. When
                        ' it is absent, the comma left at the start of the list is removed before
                        ' the WHERE is appended.
                        If lOtherName.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the stored text with the current culture.
                            ' Text it cannot parse throws, and the Catch then skips this record.
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd1 &= "TimeCreated=@TimeCreated"
                        End If

                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd1 &= ",TimeModified=@TimeModified"
                        End If

                        ' Like the two times, EditSequence, Name and IsActive are set only when
                        ' non-empty, so an empty value leaves the stored column as it was.
                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd1 &= ",EditSequence=@EditSequence"
                        End If

                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd1 &= ",Name=@Name"
                        End If

                        If lOtherName.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws and skips the record.
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd1 &= ",IsActive=@IsActive"
                        End If

                        ' From CompanyName through Notes, every column is always in the SET list,
                        ' with DBNull when the value is empty, so a field cleared in QuickBooks is
                        ' cleared in the database too. Because CompanyName is always present, the
                        ' SET list is never empty.
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",CompanyName=@CompanyName"


                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Salutation=@Salutation"


                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",FirstName=@FirstName"


                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",MiddleName=@MiddleName"


                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",LastName=@LastName"


                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Suffix=@Suffix"


                        ' The address columns are flattened from the OtherNameAddress element.
                        ' When that element is absent from the reply, all ten stay empty and are
                        ' written as NULL.
                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"


                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"


                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"


                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"


                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"


                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_City", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_City=@OtherNameAddress_City"


                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_State", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_State=@OtherNameAddress_State"


                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"


                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Country", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"


                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Note", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"


                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Phone=@Phone"


                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Mobile=@Mobile"


                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Pager=@Pager"


                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltPhone=@AltPhone"


                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Fax=@Fax"


                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                        Else
                            .Parameters.AddWithValue("@Email", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Email=@Email"


                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Contact=@Contact"


                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltContact=@AltContact"


                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AccountNumber=@AccountNumber"


                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Notes=@Notes"

                        ' ExternalGUID and UserData go back to the set-only-when-non-empty rule.
                        ' An empty UserData, as on every record parsed from QuickBooks without a
                        ' copied value, keeps the stored value.
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd1 &= ",UserData=@UserData"
                        End If

                        ' Example: for a record without TimeCreated, the text "UPDATE othername
                        ' Set ,TimeModified=@TimeModified,..." becomes "UPDATE othername Set
                        ' TimeModified=@TimeModified,...".
                        sSQLCmd1 = sSQLCmd1.Replace("UPDATE othername Set ,", "UPDATE othername Set ")
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd1 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = Module_SDKCore.oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded rise only after ExecuteNonQuery returns, so they
                    ' count statements that ran, while gRecordSent counts every record attempted.
                    gRowsUpdated += 1

                Else

                    'insert
                    sSQLCmd2 = ""
                    sSQLCmd3 = ""
                    sSQLCmd1 = "INSERT INTO othername ( "

                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess

                        .Parameters.Clear()

                        ' Column names and placeholders are built in two parallel strings, and
                        ' every entry after ListID starts with a comma. Example: a record with
                        ' only ListID, Name and Phone gives INSERT INTO othername (
                        ' ListID,Name,Phone ) VALUES ( @ListID,@Name,@Phone ).
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd2 &= "ListID"
                            sSQLCmd3 &= "@ListID"
                        End If
                        If lOtherName.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd2 &= ",TimeCreated"
                            sSQLCmd3 &= ",@TimeCreated"
                        End If
                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd2 &= ",TimeModified"
                            sSQLCmd3 &= ",@TimeModified"
                        End If
                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd2 &= ",EditSequence"
                            sSQLCmd3 &= ",@EditSequence"
                        End If
                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd2 &= ",Name"
                            sSQLCmd3 &= ",@Name"
                        End If
                        If lOtherName.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd2 &= ",IsActive"
                            sSQLCmd3 &= ",@IsActive"
                        End If
                        ' Unlike the UPDATE, the INSERT leaves out empty optional fields instead
                        ' of binding DBNull. An omitted column takes the table's default, which
                        ' for a nullable column without a default is NULL.
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                            sSQLCmd2 &= ",CompanyName"
                            sSQLCmd3 &= ",@CompanyName"
                        End If
                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                            sSQLCmd2 &= ",Salutation"
                            sSQLCmd3 &= ",@Salutation"
                        End If
                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                            sSQLCmd2 &= ",FirstName"
                            sSQLCmd3 &= ",@FirstName"
                        End If
                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                            sSQLCmd2 &= ",MiddleName"
                            sSQLCmd3 &= ",@MiddleName"
                        End If
                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                            sSQLCmd2 &= ",LastName"
                            sSQLCmd3 &= ",@LastName"
                        End If
                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                            sSQLCmd2 &= ",Suffix"
                            sSQLCmd3 &= ",@Suffix"
                        End If
                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                            sSQLCmd2 &= ",OtherNameAddress_Addr1"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr1"
                        End If
                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                            sSQLCmd2 &= ",OtherNameAddress_Addr2"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr2"
                        End If
                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                            sSQLCmd2 &= ",OtherNameAddress_Addr3"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr3"
                        End If
                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                            sSQLCmd2 &= ",OtherNameAddress_Addr4"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr4"
                        End If
                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                            sSQLCmd2 &= ",OtherNameAddress_Addr5"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr5"
                        End If
                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                            sSQLCmd2 &= ",OtherNameAddress_City"
                            sSQLCmd3 &= ",@OtherNameAddress_City"
                        End If
                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                            sSQLCmd2 &= ",OtherNameAddress_State"
                            sSQLCmd3 &= ",@OtherNameAddress_State"
                        End If
                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                            sSQLCmd2 &= ",OtherNameAddress_PostalCode"
                            sSQLCmd3 &= ",@OtherNameAddress_PostalCode"
                        End If
                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                            sSQLCmd2 &= ",OtherNameAddress_Country"
                            sSQLCmd3 &= ",@OtherNameAddress_Country"
                        End If
                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                            sSQLCmd2 &= ",OtherNameAddress_Note"
                            sSQLCmd3 &= ",@OtherNameAddress_Note"
                        End If
                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                            sSQLCmd2 &= ",Phone"
                            sSQLCmd3 &= ",@Phone"
                        End If
                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                            sSQLCmd2 &= ",Mobile"
                            sSQLCmd3 &= ",@Mobile"
                        End If
                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                            sSQLCmd2 &= ",Pager"
                            sSQLCmd3 &= ",@Pager"
                        End If
                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                            sSQLCmd2 &= ",AltPhone"
                            sSQLCmd3 &= ",@AltPhone"
                        End If
                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                            sSQLCmd2 &= ",Fax"
                            sSQLCmd3 &= ",@Fax"
                        End If
                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                            sSQLCmd2 &= ",Email"
                            sSQLCmd3 &= ",@Email"
                        End If
                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                            sSQLCmd2 &= ",Contact"
                            sSQLCmd3 &= ",@Contact"
                        End If
                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                            sSQLCmd2 &= ",AltContact"
                            sSQLCmd3 &= ",@AltContact"
                        End If
                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                            sSQLCmd2 &= ",AccountNumber"
                            sSQLCmd3 &= ",@AccountNumber"
                        End If
                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                            sSQLCmd2 &= ",Notes"
                            sSQLCmd3 &= ",@Notes"
                        End If
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd2 &= ",ExternalGUID"
                            sSQLCmd3 &= ",@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd2 &= ",UserData"
                            sSQLCmd3 &= ",@UserData"
                        End If


                        ' Assembles the statement. The parameters were added in the same order as
                        ' sSQLCmd3 lists the placeholders, as OleDb's positional binding requires.
                        sSQLCmd1 = sSQLCmd1 & sSQLCmd2 & " ) VALUES ( " & sSQLCmd3 & " )"
                        .Connection = Module_SDKCore.oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The logged SQL shows placeholders, not values, and the record's ListID
                ' identifies which record failed. NewError gets an empty key here, unlike in the
                ' UpdateQB handlers.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & lOtherName.ListID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

    End Sub
    ''' <summary>
    ''' SQL Server counterpart of AccessPopulate, using SqlClient on oConnSQL;
    ''' SendResponseToDatabase also routes Azure here. The statements, field rules and counters
    ''' match the Access version. SqlClient binds parameters by name, so their order need not follow
    ''' the text.
    ''' </summary>
    Private Sub SQLServerPopulate()


        Dim sSQLCmd As String = ""
        Dim sSQLCmd1 As String = ""
        Dim sSQLCmd2 As String = ""
        Dim sSQLCmd3 As String = ""

        ' The same single rowcount as in the Access routine: assigned only when the count query
        ' runs, and otherwise 0 for every record.
        Dim rowcount As Object = 0

        For Each lOtherName As SDKCore10.OtherName In otherNameList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                sSQLCmd1 = ""

                RaiseEvent StatusEvent("Sending to database: OtherName")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same gate as in AccessPopulate. The count runs on its own command on oConnSQL,
                ' and a new command is created for the write below.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sSQLCmd = "SELECT COUNT(*) FROM othername WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sSQLCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", lOtherName.ListID)
                    ' SQL Server returns COUNT(*) as an int, boxed by ExecuteScalar, and the
                    ' late-bound test below compares it with 0.
                    rowcount = commandSQL.ExecuteScalar()
                End If
                If rowcount > 0 Then
                    'update
                    sSQLCmd1 = "UPDATE othername Set "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' As in the Access path, TimeCreated is the one entry with no leading
                        ' comma, and a leading comma left without it is removed before the WHERE.
                        If lOtherName.TimeCreated <> "" Then
                            ' AddWithValue infers the SQL type from the .NET value: DateTime here,
                            ' strings for text fields, a Boolean for IsActive and DBNull for
                            ' cleared fields.
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd1 &= "TimeCreated=@TimeCreated"
                        End If

                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd1 &= ",TimeModified=@TimeModified"
                        End If

                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd1 &= ",EditSequence=@EditSequence"
                        End If

                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd1 &= ",Name=@Name"
                        End If

                        If lOtherName.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd1 &= ",IsActive=@IsActive"
                        End If

                        ' As in the Access update, CompanyName through Notes are always written,
                        ' and empty values clear them to NULL.
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",CompanyName=@CompanyName"


                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Salutation=@Salutation"


                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",FirstName=@FirstName"


                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",MiddleName=@MiddleName"


                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",LastName=@LastName"


                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Suffix=@Suffix"


                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"


                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"


                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"


                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"


                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"


                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_City", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_City=@OtherNameAddress_City"


                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_State", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_State=@OtherNameAddress_State"


                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"


                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Country", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"


                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Note", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"


                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Phone=@Phone"


                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Mobile=@Mobile"


                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Pager=@Pager"


                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltPhone=@AltPhone"


                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Fax=@Fax"


                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                        Else
                            .Parameters.AddWithValue("@Email", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Email=@Email"


                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Contact=@Contact"


                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltContact=@AltContact"


                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AccountNumber=@AccountNumber"


                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Notes=@Notes"

                        ' Written only when non-empty, so a stored UserData survives a refresh
                        ' whose parsed record carries none.
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd1 &= ",UserData=@UserData"
                        End If

                        sSQLCmd1 = sSQLCmd1.Replace("UPDATE othername Set ,", "UPDATE othername Set ")
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd1 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = Module_SDKCore.oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else

                    'insert
                    sSQLCmd2 = ""
                    sSQLCmd3 = ""
                    sSQLCmd1 = "INSERT INTO othername ( "

                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL

                        .Parameters.Clear()

                        ' ListID is the first column and the only one without a leading comma. The
                        ' rest follow in the fixed order below, and only non-empty fields are
                        ' included.
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd2 &= "ListID"
                            sSQLCmd3 &= "@ListID"
                        End If
                        If lOtherName.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd2 &= ",TimeCreated"
                            sSQLCmd3 &= ",@TimeCreated"
                        End If
                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd2 &= ",TimeModified"
                            sSQLCmd3 &= ",@TimeModified"
                        End If
                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd2 &= ",EditSequence"
                            sSQLCmd3 &= ",@EditSequence"
                        End If
                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd2 &= ",Name"
                            sSQLCmd3 &= ",@Name"
                        End If
                        If lOtherName.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd2 &= ",IsActive"
                            sSQLCmd3 &= ",@IsActive"
                        End If
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                            sSQLCmd2 &= ",CompanyName"
                            sSQLCmd3 &= ",@CompanyName"
                        End If
                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                            sSQLCmd2 &= ",Salutation"
                            sSQLCmd3 &= ",@Salutation"
                        End If
                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                            sSQLCmd2 &= ",FirstName"
                            sSQLCmd3 &= ",@FirstName"
                        End If
                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                            sSQLCmd2 &= ",MiddleName"
                            sSQLCmd3 &= ",@MiddleName"
                        End If
                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                            sSQLCmd2 &= ",LastName"
                            sSQLCmd3 &= ",@LastName"
                        End If
                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                            sSQLCmd2 &= ",Suffix"
                            sSQLCmd3 &= ",@Suffix"
                        End If
                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                            sSQLCmd2 &= ",OtherNameAddress_Addr1"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr1"
                        End If
                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                            sSQLCmd2 &= ",OtherNameAddress_Addr2"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr2"
                        End If
                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                            sSQLCmd2 &= ",OtherNameAddress_Addr3"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr3"
                        End If
                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                            sSQLCmd2 &= ",OtherNameAddress_Addr4"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr4"
                        End If
                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                            sSQLCmd2 &= ",OtherNameAddress_Addr5"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr5"
                        End If
                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                            sSQLCmd2 &= ",OtherNameAddress_City"
                            sSQLCmd3 &= ",@OtherNameAddress_City"
                        End If
                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                            sSQLCmd2 &= ",OtherNameAddress_State"
                            sSQLCmd3 &= ",@OtherNameAddress_State"
                        End If
                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                            sSQLCmd2 &= ",OtherNameAddress_PostalCode"
                            sSQLCmd3 &= ",@OtherNameAddress_PostalCode"
                        End If
                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                            sSQLCmd2 &= ",OtherNameAddress_Country"
                            sSQLCmd3 &= ",@OtherNameAddress_Country"
                        End If
                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                            sSQLCmd2 &= ",OtherNameAddress_Note"
                            sSQLCmd3 &= ",@OtherNameAddress_Note"
                        End If
                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                            sSQLCmd2 &= ",Phone"
                            sSQLCmd3 &= ",@Phone"
                        End If
                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                            sSQLCmd2 &= ",Mobile"
                            sSQLCmd3 &= ",@Mobile"
                        End If
                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                            sSQLCmd2 &= ",Pager"
                            sSQLCmd3 &= ",@Pager"
                        End If
                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                            sSQLCmd2 &= ",AltPhone"
                            sSQLCmd3 &= ",@AltPhone"
                        End If
                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                            sSQLCmd2 &= ",Fax"
                            sSQLCmd3 &= ",@Fax"
                        End If
                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                            sSQLCmd2 &= ",Email"
                            sSQLCmd3 &= ",@Email"
                        End If
                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                            sSQLCmd2 &= ",Contact"
                            sSQLCmd3 &= ",@Contact"
                        End If
                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                            sSQLCmd2 &= ",AltContact"
                            sSQLCmd3 &= ",@AltContact"
                        End If
                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                            sSQLCmd2 &= ",AccountNumber"
                            sSQLCmd3 &= ",@AccountNumber"
                        End If
                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                            sSQLCmd2 &= ",Notes"
                            sSQLCmd3 &= ",@Notes"
                        End If
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd2 &= ",ExternalGUID"
                            sSQLCmd3 &= ",@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd2 &= ",UserData"
                            sSQLCmd3 &= ",@UserData"
                        End If

                        sSQLCmd1 = sSQLCmd1 & sSQLCmd2 & " ) VALUES ( " & sSQLCmd3 & " )"
                        .Connection = Module_SDKCore.oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The error is logged with the record's ListID and statement text, and the loop
                ' continues with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & lOtherName.ListID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next


    End Sub
    Private Sub MySQLServerPopulate()

        Dim sSQLCmd As String = ""
        Dim sSQLCmd1 As String = ""
        Dim sSQLCmd2 As String = ""
        Dim sSQLCmd3 As String = ""

        Dim rowcount As Object = 0

        For Each lOtherName As SDKCore10.OtherName In otherNameList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                sSQLCmd1 = ""

                RaiseEvent StatusEvent("Sending to database: OtherName")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same gate as on the other backends. When it is false, every record in this call
                ' is inserted without a lookup.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sSQLCmd = "SELECT COUNT(*) FROM othername WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSQLCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", lOtherName.ListID)
                    ' MySQL returns COUNT(*) as a 64-bit integer. Because rowcount is an Object,
                    ' the late-bound test below can compare it with 0.
                    rowcount = commandMySQL.ExecuteScalar()
                End If
                If rowcount > 0 Then
                    'update
                    sSQLCmd1 = "UPDATE othername Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the one entry with no leading comma. A leading comma left
                        ' without it is removed before the WHERE.
                        If lOtherName.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd1 &= "TimeCreated=@TimeCreated"
                        End If

                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd1 &= ",TimeModified=@TimeModified"
                        End If

                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd1 &= ",EditSequence=@EditSequence"
                        End If

                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd1 &= ",Name=@Name"
                        End If

                        If lOtherName.IsActive <> "" Then
                            ' IsActive goes through Convert.ToBoolean and the dates through
                            ' Convert.ToDateTime, as on Access and SQL Server, so unparsable text
                            ' skips the record.
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd1 &= ",IsActive=@IsActive"
                        End If

                        ' CompanyName through Notes are always in the SET list, with DBNull for
                        ' empty values.
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",CompanyName=@CompanyName"


                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Salutation=@Salutation"


                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",FirstName=@FirstName"


                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",MiddleName=@MiddleName"


                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",LastName=@LastName"


                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Suffix=@Suffix"


                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"


                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"


                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"


                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"


                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"


                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_City", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_City=@OtherNameAddress_City"


                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_State", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_State=@OtherNameAddress_State"


                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"


                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Country", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"


                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                        Else
                            .Parameters.AddWithValue("@OtherNameAddress_Note", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"


                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Phone=@Phone"


                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Mobile=@Mobile"


                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Pager=@Pager"


                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltPhone=@AltPhone"


                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Fax=@Fax"


                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                        Else
                            .Parameters.AddWithValue("@Email", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Email=@Email"


                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Contact=@Contact"


                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AltContact=@AltContact"


                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",AccountNumber=@AccountNumber"


                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If

                        sSQLCmd1 &= ",Notes=@Notes"

                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd1 &= ",UserData=@UserData"
                        End If

                        ' Turns "UPDATE othername Set ," into "UPDATE othername Set " when
                        ' TimeCreated was empty, before the WHERE clause is appended.
                        sSQLCmd1 = sSQLCmd1.Replace("UPDATE othername Set ,", "UPDATE othername Set ")
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd1 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = Module_SDKCore.oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1

                Else

                    'insert
                    sSQLCmd2 = ""
                    sSQLCmd3 = ""
                    sSQLCmd1 = "INSERT INTO othername ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL

                        .Parameters.Clear()

                        ' Insert lists are built as on the other backends, starting with ListID
                        ' and adding only non-empty fields.
                        If lOtherName.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lOtherName.ListID)
                            sSQLCmd2 &= "ListID"
                            sSQLCmd3 &= "@ListID"
                        End If
                        If lOtherName.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated))
                            sSQLCmd2 &= ",TimeCreated"
                            sSQLCmd3 &= ",@TimeCreated"
                        End If
                        If lOtherName.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified))
                            sSQLCmd2 &= ",TimeModified"
                            sSQLCmd3 &= ",@TimeModified"
                        End If
                        If lOtherName.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lOtherName.EditSequence)
                            sSQLCmd2 &= ",EditSequence"
                            sSQLCmd3 &= ",@EditSequence"
                        End If
                        If lOtherName.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lOtherName.Name)
                            sSQLCmd2 &= ",Name"
                            sSQLCmd3 &= ",@Name"
                        End If
                        If lOtherName.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", System.Convert.ToBoolean(lOtherName.IsActive))
                            sSQLCmd2 &= ",IsActive"
                            sSQLCmd3 &= ",@IsActive"
                        End If
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", lOtherName.CompanyName)
                            sSQLCmd2 &= ",CompanyName"
                            sSQLCmd3 &= ",@CompanyName"
                        End If
                        If lOtherName.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", lOtherName.Salutation)
                            sSQLCmd2 &= ",Salutation"
                            sSQLCmd3 &= ",@Salutation"
                        End If
                        If lOtherName.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", lOtherName.FirstName)
                            sSQLCmd2 &= ",FirstName"
                            sSQLCmd3 &= ",@FirstName"
                        End If
                        If lOtherName.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", lOtherName.MiddleName)
                            sSQLCmd2 &= ",MiddleName"
                            sSQLCmd3 &= ",@MiddleName"
                        End If
                        If lOtherName.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", lOtherName.LastName)
                            sSQLCmd2 &= ",LastName"
                            sSQLCmd3 &= ",@LastName"
                        End If
                        If lOtherName.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", lOtherName.Suffix)
                            sSQLCmd2 &= ",Suffix"
                            sSQLCmd3 &= ",@Suffix"
                        End If
                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1)
                            sSQLCmd2 &= ",OtherNameAddress_Addr1"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr1"
                        End If
                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2)
                            sSQLCmd2 &= ",OtherNameAddress_Addr2"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr2"
                        End If
                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3)
                            sSQLCmd2 &= ",OtherNameAddress_Addr3"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr3"
                        End If
                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4)
                            sSQLCmd2 &= ",OtherNameAddress_Addr4"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr4"
                        End If
                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5)
                            sSQLCmd2 &= ",OtherNameAddress_Addr5"
                            sSQLCmd3 &= ",@OtherNameAddress_Addr5"
                        End If
                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_City", lOtherName.OtherNameAddress_City)
                            sSQLCmd2 &= ",OtherNameAddress_City"
                            sSQLCmd3 &= ",@OtherNameAddress_City"
                        End If
                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_State", lOtherName.OtherNameAddress_State)
                            sSQLCmd2 &= ",OtherNameAddress_State"
                            sSQLCmd3 &= ",@OtherNameAddress_State"
                        End If
                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode)
                            sSQLCmd2 &= ",OtherNameAddress_PostalCode"
                            sSQLCmd3 &= ",@OtherNameAddress_PostalCode"
                        End If
                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Country", lOtherName.OtherNameAddress_Country)
                            sSQLCmd2 &= ",OtherNameAddress_Country"
                            sSQLCmd3 &= ",@OtherNameAddress_Country"
                        End If
                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.AddWithValue("@OtherNameAddress_Note", lOtherName.OtherNameAddress_Note)
                            sSQLCmd2 &= ",OtherNameAddress_Note"
                            sSQLCmd3 &= ",@OtherNameAddress_Note"
                        End If
                        If lOtherName.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", lOtherName.Phone)
                            sSQLCmd2 &= ",Phone"
                            sSQLCmd3 &= ",@Phone"
                        End If
                        If lOtherName.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", lOtherName.Mobile)
                            sSQLCmd2 &= ",Mobile"
                            sSQLCmd3 &= ",@Mobile"
                        End If
                        If lOtherName.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", lOtherName.Pager)
                            sSQLCmd2 &= ",Pager"
                            sSQLCmd3 &= ",@Pager"
                        End If
                        If lOtherName.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", lOtherName.AltPhone)
                            sSQLCmd2 &= ",AltPhone"
                            sSQLCmd3 &= ",@AltPhone"
                        End If
                        If lOtherName.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", lOtherName.Fax)
                            sSQLCmd2 &= ",Fax"
                            sSQLCmd3 &= ",@Fax"
                        End If
                        If lOtherName.Email <> "" Then
                            .Parameters.AddWithValue("@Email", lOtherName.Email)
                            sSQLCmd2 &= ",Email"
                            sSQLCmd3 &= ",@Email"
                        End If
                        If lOtherName.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", lOtherName.Contact)
                            sSQLCmd2 &= ",Contact"
                            sSQLCmd3 &= ",@Contact"
                        End If
                        If lOtherName.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", lOtherName.AltContact)
                            sSQLCmd2 &= ",AltContact"
                            sSQLCmd3 &= ",@AltContact"
                        End If
                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", lOtherName.AccountNumber)
                            sSQLCmd2 &= ",AccountNumber"
                            sSQLCmd3 &= ",@AccountNumber"
                        End If
                        If lOtherName.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", lOtherName.Notes)
                            sSQLCmd2 &= ",Notes"
                            sSQLCmd3 &= ",@Notes"
                        End If
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lOtherName.ExternalGUID)
                            sSQLCmd2 &= ",ExternalGUID"
                            sSQLCmd3 &= ",@ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lOtherName.UserData)
                            sSQLCmd2 &= ",UserData"
                            sSQLCmd3 &= ",@UserData"
                        End If

                        sSQLCmd1 = sSQLCmd1 & sSQLCmd2 & " ) VALUES ( " & sSQLCmd3 & " )"
                        .Connection = Module_SDKCore.oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The error is logged with ListID and statement text and recorded, and the loop
                ' moves on to the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & lOtherName.ListID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next


    End Sub
    ''' <summary>
    ''' Oracle counterpart of the populate routines, using :name placeholders. Unlike the other
    ''' backends, its update skips empty optional fields instead of writing NULL. It passes
    ''' IsActive as text.
    ''' </summary>
    Private Sub OraclePopulate()


        ' rowcount receives the Oracle COUNT(*) result, which ODP.NET returns as a decimal. The
        ' late-bound test below compares it with 0.
        Dim sSQLCmd As String = ""
        Dim sSQLCmd1 As String = ""
        Dim sSQLCmd2 As String = ""
        Dim sSQLCmd3 As String = ""
        Dim rowcount As Object = 0

        For Each lOtherName As SDKCore10.OtherName In otherNameList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                sSQLCmd1 = ""

                RaiseEvent StatusEvent("Sending to database: OtherName")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' ODP.NET binds parameters by position unless BindByName is set, and it is not
                    ' set here. Each OracleParameter is therefore added in the order its :name
                    ' appears in the text, and the names serve only as labels.
                    sSQLCmd = "SELECT COUNT(*) FROM othername WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sSQLCmd, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", lOtherName.ListID))
                    rowcount = commandOracle.ExecuteScalar()
                End If
                If rowcount > 0 Then
                    'update
                    sSQLCmd1 = "UPDATE othername Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand


                    With commandOracle

                        .Parameters.Clear()
                        ' Every SET entry in this update is conditional. A field cleared in
                        ' QuickBooks therefore keeps its old value in Oracle, where the other
                        ' backends would write NULL.
                        If lOtherName.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated)))
                            sSQLCmd1 &= "TimeCreated=:TimeCreated"
                        End If

                        If lOtherName.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified)))
                            sSQLCmd1 &= ",TimeModified=:TimeModified"
                        End If

                        If lOtherName.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", lOtherName.EditSequence))
                            sSQLCmd1 &= ",EditSequence=:EditSequence"
                        End If

                        If lOtherName.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", lOtherName.Name))
                            sSQLCmd1 &= ",Name=:Name"
                        End If

                        If lOtherName.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", lOtherName.IsActive))
                            sSQLCmd1 &= ",IsActive=:IsActive"
                        End If

                        If lOtherName.CompanyName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", lOtherName.CompanyName))
                            sSQLCmd1 &= ",CompanyName=:CompanyName"
                        End If


                        If lOtherName.Salutation <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", lOtherName.Salutation))
                            sSQLCmd1 &= ",Salutation=:Salutation"
                        End If


                        If lOtherName.FirstName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", lOtherName.FirstName))
                            sSQLCmd1 &= ",FirstName=:FirstName"
                        End If


                        If lOtherName.MiddleName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", lOtherName.MiddleName))
                            sSQLCmd1 &= ",MiddleName=:MiddleName"
                        End If


                        If lOtherName.LastName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", lOtherName.LastName))
                            sSQLCmd1 &= ",LastName=:LastName"
                        End If


                        If lOtherName.Suffix <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Suffix", lOtherName.Suffix))
                            sSQLCmd1 &= ",Suffix=:Suffix"
                        End If


                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1))
                            sSQLCmd1 &= ",OtherNameAddress_Addr1=:OtherNameAddress_Addr1"
                        End If


                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2))
                            sSQLCmd1 &= ",OtherNameAddress_Addr2=:OtherNameAddress_Addr2"
                        End If


                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3))
                            sSQLCmd1 &= ",OtherNameAddress_Addr3=:OtherNameAddress_Addr3"
                        End If


                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4))
                            sSQLCmd1 &= ",OtherNameAddress_Addr4=:OtherNameAddress_Addr4"
                        End If


                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5))
                            sSQLCmd1 &= ",OtherNameAddress_Addr5=:OtherNameAddress_Addr5"
                        End If


                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_City", lOtherName.OtherNameAddress_City))
                            sSQLCmd1 &= ",OtherNameAddress_City=:OtherNameAddress_City"
                        End If


                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_State", lOtherName.OtherNameAddress_State))
                            sSQLCmd1 &= ",OtherNameAddress_State=:OtherNameAddress_State"
                        End If


                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode))
                            sSQLCmd1 &= ",OtherNameAddress_PostalCode=:OtherNameAddress_PostalCode"
                        End If


                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Country", lOtherName.OtherNameAddress_Country))
                            sSQLCmd1 &= ",OtherNameAddress_Country=:OtherNameAddress_Country"
                        End If


                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Note", lOtherName.OtherNameAddress_Note))
                            sSQLCmd1 &= ",OtherNameAddress_Note=:OtherNameAddress_Note"
                        End If


                        If lOtherName.Phone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", lOtherName.Phone))
                            sSQLCmd1 &= ",Phone=:Phone"
                        End If


                        If lOtherName.Mobile <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", lOtherName.Mobile))
                            sSQLCmd1 &= ",Mobile=:Mobile"
                        End If


                        If lOtherName.Pager <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", lOtherName.Pager))
                            sSQLCmd1 &= ",Pager=:Pager"
                        End If


                        If lOtherName.AltPhone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", lOtherName.AltPhone))
                            sSQLCmd1 &= ",AltPhone=:AltPhone"
                        End If


                        If lOtherName.Fax <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", lOtherName.Fax))
                            sSQLCmd1 &= ",Fax=:Fax"
                        End If


                        If lOtherName.Email <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", lOtherName.Email))
                            sSQLCmd1 &= ",Email=:Email"
                        End If


                        If lOtherName.Contact <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", lOtherName.Contact))
                            sSQLCmd1 &= ",Contact=:Contact"
                        End If


                        If lOtherName.AltContact <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", lOtherName.AltContact))
                            sSQLCmd1 &= ",AltContact=:AltContact"
                        End If


                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", lOtherName.AccountNumber))
                            sSQLCmd1 &= ",AccountNumber=:AccountNumber"
                        End If


                        If lOtherName.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", lOtherName.Notes))
                            sSQLCmd1 &= ",Notes=:Notes"
                        End If


                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", lOtherName.ExternalGUID))
                            sSQLCmd1 &= ",ExternalGUID=:ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", lOtherName.UserData))
                            sSQLCmd1 &= ",UserData=:UserData"
                        End If
                        ' Removes the leading comma when TimeCreated was empty. The parameters
                        ' were already added in SET order, so positional binding is unaffected.
                        sSQLCmd1 = sSQLCmd1.Replace("UPDATE othername Set ,", "UPDATE othername Set ")
                        If lOtherName.ListID <> "" Then
                            ' ListID is added last, matching the position of :ListID at the end of
                            ' the statement, as positional binding needs.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", lOtherName.ListID))
                            sSQLCmd1 &= " WHERE ListID=:ListID"
                        End If


                        .Connection = Module_SDKCore.oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1

                Else

                    'insert
                    sSQLCmd2 = ""
                    sSQLCmd3 = ""
                    sSQLCmd1 = "INSERT INTO othername ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle

                        .Parameters.Clear()

                        ' The insert adds parameters in the same order as the placeholders in
                        ' sSQLCmd3, which positional binding requires.
                        If lOtherName.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", lOtherName.ListID))
                            sSQLCmd2 &= "ListID"
                            sSQLCmd3 &= ":ListID"
                        End If
                        If lOtherName.TimeCreated <> "" Then
                            ' Dates are bound as DateTime values from Convert.ToDateTime, as on
                            ' the other backends. Only IsActive is bound as its text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", System.Convert.ToDateTime(lOtherName.TimeCreated)))
                            sSQLCmd2 &= ",TimeCreated"
                            sSQLCmd3 &= ",:TimeCreated"
                        End If
                        If lOtherName.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", System.Convert.ToDateTime(lOtherName.TimeModified)))
                            sSQLCmd2 &= ",TimeModified"
                            sSQLCmd3 &= ",:TimeModified"
                        End If
                        If lOtherName.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", lOtherName.EditSequence))
                            sSQLCmd2 &= ",EditSequence"
                            sSQLCmd3 &= ",:EditSequence"
                        End If
                        If lOtherName.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", lOtherName.Name))
                            sSQLCmd2 &= ",Name"
                            sSQLCmd3 &= ",:Name"
                        End If
                        If lOtherName.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", lOtherName.IsActive))
                            sSQLCmd2 &= ",IsActive"
                            sSQLCmd3 &= ",:IsActive"
                        End If
                        If lOtherName.CompanyName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", lOtherName.CompanyName))
                            sSQLCmd2 &= ",CompanyName"
                            sSQLCmd3 &= ",:CompanyName"
                        End If
                        If lOtherName.Salutation <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", lOtherName.Salutation))
                            sSQLCmd2 &= ",Salutation"
                            sSQLCmd3 &= ",:Salutation"
                        End If
                        If lOtherName.FirstName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", lOtherName.FirstName))
                            sSQLCmd2 &= ",FirstName"
                            sSQLCmd3 &= ",:FirstName"
                        End If
                        If lOtherName.MiddleName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", lOtherName.MiddleName))
                            sSQLCmd2 &= ",MiddleName"
                            sSQLCmd3 &= ",:MiddleName"
                        End If
                        If lOtherName.LastName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", lOtherName.LastName))
                            sSQLCmd2 &= ",LastName"
                            sSQLCmd3 &= ",:LastName"
                        End If
                        If lOtherName.Suffix <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Suffix", lOtherName.Suffix))
                            sSQLCmd2 &= ",Suffix"
                            sSQLCmd3 &= ",:Suffix"
                        End If
                        If lOtherName.OtherNameAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr1", lOtherName.OtherNameAddress_Addr1))
                            sSQLCmd2 &= ",OtherNameAddress_Addr1"
                            sSQLCmd3 &= ",:OtherNameAddress_Addr1"
                        End If
                        If lOtherName.OtherNameAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr2", lOtherName.OtherNameAddress_Addr2))
                            sSQLCmd2 &= ",OtherNameAddress_Addr2"
                            sSQLCmd3 &= ",:OtherNameAddress_Addr2"
                        End If
                        If lOtherName.OtherNameAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr3", lOtherName.OtherNameAddress_Addr3))
                            sSQLCmd2 &= ",OtherNameAddress_Addr3"
                            sSQLCmd3 &= ",:OtherNameAddress_Addr3"
                        End If
                        If lOtherName.OtherNameAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr4", lOtherName.OtherNameAddress_Addr4))
                            sSQLCmd2 &= ",OtherNameAddress_Addr4"
                            sSQLCmd3 &= ",:OtherNameAddress_Addr4"
                        End If
                        If lOtherName.OtherNameAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr5", lOtherName.OtherNameAddress_Addr5))
                            sSQLCmd2 &= ",OtherNameAddress_Addr5"
                            sSQLCmd3 &= ",:OtherNameAddress_Addr5"
                        End If
                        If lOtherName.OtherNameAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_City", lOtherName.OtherNameAddress_City))
                            sSQLCmd2 &= ",OtherNameAddress_City"
                            sSQLCmd3 &= ",:OtherNameAddress_City"
                        End If
                        If lOtherName.OtherNameAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_State", lOtherName.OtherNameAddress_State))
                            sSQLCmd2 &= ",OtherNameAddress_State"
                            sSQLCmd3 &= ",:OtherNameAddress_State"
                        End If
                        If lOtherName.OtherNameAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_PostalCode", lOtherName.OtherNameAddress_PostalCode))
                            sSQLCmd2 &= ",OtherNameAddress_PostalCode"
                            sSQLCmd3 &= ",:OtherNameAddress_PostalCode"
                        End If
                        If lOtherName.OtherNameAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Country", lOtherName.OtherNameAddress_Country))
                            sSQLCmd2 &= ",OtherNameAddress_Country"
                            sSQLCmd3 &= ",:OtherNameAddress_Country"
                        End If
                        If lOtherName.OtherNameAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Note", lOtherName.OtherNameAddress_Note))
                            sSQLCmd2 &= ",OtherNameAddress_Note"
                            sSQLCmd3 &= ",:OtherNameAddress_Note"
                        End If
                        If lOtherName.Phone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", lOtherName.Phone))
                            sSQLCmd2 &= ",Phone"
                            sSQLCmd3 &= ",:Phone"
                        End If
                        If lOtherName.Mobile <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", lOtherName.Mobile))
                            sSQLCmd2 &= ",Mobile"
                            sSQLCmd3 &= ",:Mobile"
                        End If
                        If lOtherName.Pager <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", lOtherName.Pager))
                            sSQLCmd2 &= ",Pager"
                            sSQLCmd3 &= ",:Pager"
                        End If
                        If lOtherName.AltPhone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", lOtherName.AltPhone))
                            sSQLCmd2 &= ",AltPhone"
                            sSQLCmd3 &= ",:AltPhone"
                        End If
                        If lOtherName.Fax <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", lOtherName.Fax))
                            sSQLCmd2 &= ",Fax"
                            sSQLCmd3 &= ",:Fax"
                        End If
                        If lOtherName.Email <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", lOtherName.Email))
                            sSQLCmd2 &= ",Email"
                            sSQLCmd3 &= ",:Email"
                        End If
                        If lOtherName.Contact <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", lOtherName.Contact))
                            sSQLCmd2 &= ",Contact"
                            sSQLCmd3 &= ",:Contact"
                        End If
                        If lOtherName.AltContact <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", lOtherName.AltContact))
                            sSQLCmd2 &= ",AltContact"
                            sSQLCmd3 &= ",:AltContact"
                        End If
                        If lOtherName.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", lOtherName.AccountNumber))
                            sSQLCmd2 &= ",AccountNumber"
                            sSQLCmd3 &= ",:AccountNumber"
                        End If
                        If lOtherName.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", lOtherName.Notes))
                            sSQLCmd2 &= ",Notes"
                            sSQLCmd3 &= ",:Notes"
                        End If
                        If lOtherName.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", lOtherName.ExternalGUID))
                            sSQLCmd2 &= ",ExternalGUID"
                            sSQLCmd3 &= ",:ExternalGUID"
                        End If
                        If lOtherName.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", lOtherName.UserData))
                            sSQLCmd2 &= ",UserData"
                            sSQLCmd3 &= ",:UserData"
                        End If

                        sSQLCmd1 = sSQLCmd1 & sSQLCmd2 & " ) VALUES ( " & sSQLCmd3 & " )"
                        .Connection = Module_SDKCore.oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The error is logged with ListID and statement text and recorded, and the next
                ' record is still processed.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & lOtherName.ListID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next


    End Sub
#End Region

#Region "Private Sub WalkOtherNameQueryRs"
    ''' <summary>
    ''' Parses a qbXML reply into OtherName records appended to the list passed in. It loads
    ''' _Response when that is non-empty and gResponse otherwise, then picks the first
    ''' OtherNameAddRs, OtherNameModRs or OtherNameQueryRs element by the flags; AddRs wins if both
    ''' flags are set. It stores that element in the shared gResponseNode and walks the records only
    ''' when gStatusCode is 0 or higher. The list is never cleared here, so callers pass a new list.
    ''' Errors, including malformed XML, are logged.
    ''' </summary>
    Private Sub WalkOtherNameQueryRs(ByVal _otherNameList As List(Of OtherName), Optional ByVal _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Dim lOtherNameRetList As System.Xml.XmlNodeList
        Dim lResponseNodeList As System.Xml.XmlNodeList
        Dim iOtherNameRet As Integer

        Try
            Dim tempResponseDoc As New Xml.XmlDocument

            ' An empty _Response means gResponse is used instead. LoadXml on an empty gResponse
            ' throws, and the Catch below handles it.
            If _Response <> "" Then
                tempResponseDoc.LoadXml(_Response)
            Else
                tempResponseDoc.LoadXml(gResponse)
            End If

            If _AddRs Then
                lResponseNodeList = tempResponseDoc.GetElementsByTagName("OtherNameAddRs")
            ElseIf _ModRs Then
                lResponseNodeList = tempResponseDoc.GetElementsByTagName("OtherNameModRs")
            Else
                lResponseNodeList = tempResponseDoc.GetElementsByTagName("OtherNameQueryRs")
            End If
            ' With no matching response element nothing is parsed and the list stays as passed.
            ' Callers that then use First get an exception.
            If lResponseNodeList.Count > 0 Then
                gResponseNode = lResponseNodeList.Item(0)
                ' The gate reads the gStatusCode left by the last GetAttributes call, not a status
                ' from this reply. Example: after a 3200 modify reply the code is "3200", which is
                ' 0 or more, so the record is parsed and its EditSequence is used for the retry.
                ' "-1" skips parsing, and non-numeric text throws in Convert.ToInt32 and is
                ' caught.
                If System.Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The XPath starts with //, which searches from the document root. It matches
                    ' OtherNameRet elements anywhere in the loaded reply, not only those inside
                    ' gResponseNode.
                    lOtherNameRetList = gResponseNode.SelectNodes("//OtherNameRet")
                    For iOtherNameRet = 0 To lOtherNameRetList.Count - 1
                        Dim lOtherNameRet As System.Xml.XmlNode = lOtherNameRetList.Item(iOtherNameRet)
                        ' Each node adds one record. A node that throws while being read is
                        ' skipped inside WalkOtherNameRet, and the remaining nodes are still
                        ' walked.
                        WalkOtherNameRet(lOtherNameRet, _otherNameList)
                    Next iOtherNameRet
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing OtherName Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Private Sub WalkOtherNameRet"
    ''' <summary>
    ''' Copies the direct child elements of one OtherNameRet node into a new OtherName and appends
    ''' it to the list. Each field is set only when its element is present, so absent elements leave
    ''' the record's defaults. VB compares Nothing equal to "", so the populate routines treat such
    ''' fields as empty either way. UserData and Operation are never read from the reply.
    ''' </summary>
    Private Sub WalkOtherNameRet(ByVal OtherNameRet As System.Xml.XmlNode, ByVal _otherNameList As List(Of OtherName))
        Try
            ' A null node adds nothing to the list.
            If OtherNameRet Is Nothing Then
                Return

            Else
                Dim newOtherName As New OtherName
                With newOtherName

                    ' The ./ prefix keeps each lookup relative to this node, so a ListID from
                    ' another record or a nested element is not picked up.
                    If OtherNameRet.SelectSingleNode("./ListID") Is Nothing = False Then .ListID = OtherNameRet.SelectSingleNode("./ListID").InnerText

                    ' Times pass through DateTimeFromQBToDB before being stored. The populate routines later
                    ' parse the result with Convert.ToDateTime.
                    If OtherNameRet.SelectSingleNode("./TimeCreated") Is Nothing = False Then .TimeCreated = DateTimeFromQBToDB(OtherNameRet.SelectSingleNode("./TimeCreated").InnerText)

                    If OtherNameRet.SelectSingleNode("./TimeModified") Is Nothing = False Then .TimeModified = DateTimeFromQBToDB(OtherNameRet.SelectSingleNode("./TimeModified").InnerText)

                    If OtherNameRet.SelectSingleNode("./EditSequence") Is Nothing = False Then .EditSequence = OtherNameRet.SelectSingleNode("./EditSequence").InnerText

                    If OtherNameRet.SelectSingleNode("./Name") Is Nothing = False Then .Name = OtherNameRet.SelectSingleNode("./Name").InnerText

                    ' IsActive is kept as the reply text. Access, SQL Server and MySQL convert it
                    ' with Convert.ToBoolean, while Oracle binds it unchanged.
                    If OtherNameRet.SelectSingleNode("./IsActive") Is Nothing = False Then .IsActive = OtherNameRet.SelectSingleNode("./IsActive").InnerText

                    If OtherNameRet.SelectSingleNode("./CompanyName") Is Nothing = False Then .CompanyName = OtherNameRet.SelectSingleNode("./CompanyName").InnerText

                    If OtherNameRet.SelectSingleNode("./Salutation") Is Nothing = False Then .Salutation = OtherNameRet.SelectSingleNode("./Salutation").InnerText

                    If OtherNameRet.SelectSingleNode("./FirstName") Is Nothing = False Then .FirstName = OtherNameRet.SelectSingleNode("./FirstName").InnerText

                    If OtherNameRet.SelectSingleNode("./MiddleName") Is Nothing = False Then .MiddleName = OtherNameRet.SelectSingleNode("./MiddleName").InnerText

                    If OtherNameRet.SelectSingleNode("./LastName") Is Nothing = False Then .LastName = OtherNameRet.SelectSingleNode("./LastName").InnerText

                    If OtherNameRet.SelectSingleNode("./Suffix") Is Nothing = False Then .Suffix = OtherNameRet.SelectSingleNode("./Suffix").InnerText
                    ' The ten address fields are read only when the OtherNameAddress element
                    ' exists; without it they all stay empty.
                    If OtherNameRet.SelectSingleNode("./OtherNameAddress") Is Nothing = False Then

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr1") Is Nothing = False Then .OtherNameAddress_Addr1 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr1").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr2") Is Nothing = False Then .OtherNameAddress_Addr2 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr2").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr3") Is Nothing = False Then .OtherNameAddress_Addr3 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr3").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr4") Is Nothing = False Then .OtherNameAddress_Addr4 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr4").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr5") Is Nothing = False Then .OtherNameAddress_Addr5 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr5").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/City") Is Nothing = False Then .OtherNameAddress_City = OtherNameRet.SelectSingleNode("./OtherNameAddress/City").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/State") Is Nothing = False Then .OtherNameAddress_State = OtherNameRet.SelectSingleNode("./OtherNameAddress/State").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/PostalCode") Is Nothing = False Then .OtherNameAddress_PostalCode = OtherNameRet.SelectSingleNode("./OtherNameAddress/PostalCode").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Country") Is Nothing = False Then .OtherNameAddress_Country = OtherNameRet.SelectSingleNode("./OtherNameAddress/Country").InnerText

                        If OtherNameRet.SelectSingleNode("./OtherNameAddress/Note") Is Nothing = False Then .OtherNameAddress_Note = OtherNameRet.SelectSingleNode("./OtherNameAddress/Note").InnerText

                    End If

                    If OtherNameRet.SelectSingleNode("./Phone") Is Nothing = False Then .Phone = OtherNameRet.SelectSingleNode("./Phone").InnerText

                    If OtherNameRet.SelectSingleNode("./Mobile") Is Nothing = False Then .Mobile = OtherNameRet.SelectSingleNode("./Mobile").InnerText

                    If OtherNameRet.SelectSingleNode("./Pager") Is Nothing = False Then .Pager = OtherNameRet.SelectSingleNode("./Pager").InnerText

                    If OtherNameRet.SelectSingleNode("./AltPhone") Is Nothing = False Then .AltPhone = OtherNameRet.SelectSingleNode("./AltPhone").InnerText

                    If OtherNameRet.SelectSingleNode("./Fax") Is Nothing = False Then .Fax = OtherNameRet.SelectSingleNode("./Fax").InnerText

                    If OtherNameRet.SelectSingleNode("./Email") Is Nothing = False Then .Email = OtherNameRet.SelectSingleNode("./Email").InnerText

                    If OtherNameRet.SelectSingleNode("./Contact") Is Nothing = False Then .Contact = OtherNameRet.SelectSingleNode("./Contact").InnerText

                    If OtherNameRet.SelectSingleNode("./AltContact") Is Nothing = False Then .AltContact = OtherNameRet.SelectSingleNode("./AltContact").InnerText

                    If OtherNameRet.SelectSingleNode("./AccountNumber") Is Nothing = False Then .AccountNumber = OtherNameRet.SelectSingleNode("./AccountNumber").InnerText

                    If OtherNameRet.SelectSingleNode("./Notes") Is Nothing = False Then .Notes = OtherNameRet.SelectSingleNode("./Notes").InnerText

                    ' ExternalGUID is the last field read. UserData is not in the reply;
                    ' RefreshRecords, AddRecords and ModRecords restore it from gUserData before
                    ' writing.
                    If OtherNameRet.SelectSingleNode("./ExternalGUID") Is Nothing = False Then .ExternalGUID = OtherNameRet.SelectSingleNode("./ExternalGUID").InnerText


                End With
                ' Appended only after every field is read, so a failure part-way through leaves no
                ' partial record in the list.
                _otherNameList.Add(newOtherName)
            End If

        Catch ex As Exception
            ' The error is logged and recorded, and the calling loop goes on with the next node.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
