Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml

''' <summary>
''' Moves unit-of-measure sets between QuickBooks and the company database. Each method reads the
''' outcome of its QuickBooks request from global fields such as gResponse, gStatusCode and
''' gStatusMessage, and checks gCancel between stages.
''' </summary>
Public Class UnitOfMeasureSets

    ''' <summary>
    ''' Progress text for a listener. The entry points and the writers raise it at each stage, so
    ''' the texts arrive in the order the stages run. Populate, for example, sends "Querying
    ''' QuickBooks", then "QuickBooks Queried", then "Sending records to database".
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Two callers fill this event on different scales. The database writers pass gRowsAdded +
    ''' gRowsUpdated against gtotalRecord. AddRecords passes gRecordAdded against gRecordAddCount.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised with no data each time a gCancel check succeeds, just before the method returns False
    ''' or leaves its Sub. A listener can use it to tell an abort apart from a False caused by an
    ''' error.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Carries "DefaultUnit" or "RelatedUnit" when a set's child rows start to be written, and an
    ''' empty string when that set's inserts finish. If the child loop throws, the Catch skips the
    ''' empty-string event for that set.
    ''' </summary>
    Public Event ChildTableEvent(ByVal _TableName As String)
    ''' <summary>
    ''' The first argument restarts at 1 for each set. The second is the child total summed over the
    ''' sets during the parent pass. With two sets holding 2 and 3 default units, the events read
    ''' 1/5, 2/5, then 1/5, 2/5, 3/5.
    ''' </summary>
    Public Event ChildRecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)

    ''' <summary>
    ''' Name used in QuickBooks requests, log texts and NewError records. Every request helper call
    ''' in this class receives it together with qbTableName.UnitOfMeasure.
    ''' </summary>
    Public Const TableNameQB As String = "UnitOfMeasureSet"
    ''' <summary>
    ''' Passed to the database helpers such as CreateTable, DeleteRecordFromDB,
    ''' GetRecordToRefreshByTableName and SetOperationFieldListID. The SQL text in the four writers
    ''' spells the table name literally, so changing this constant alone leaves those statements as
    ''' they are.
    ''' </summary>
    Public Const TableNameDB As String = "unitofmeasureset"
    ''' <summary>
    ''' The request calls in this class pass qbTableName.UnitOfMeasure directly rather than reading
    ''' this constant, so changing it would not change what is requested.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.UnitOfMeasure
    ''' <summary>
    ''' None of the capability constants is read inside this class. InsertAllows True matches the
    ''' "add" branch that UpdateQB sends through AddRecords.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' UpdateQB acts only on the add and refresh operations.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    ''' <summary>
    ''' UpdateQB has no branch that deletes in QuickBooks. Deletions travel only from QuickBooks
    ''' into the database, through HandlesDeletedListFromQB.
    ''' </summary>
    Public Const DeleteAllows As Boolean = False
    ''' <summary>
    ''' Matches Populate, which asks GetRecordCountFullPopulateTables for a count and then sends the
    ''' table's full query rather than a change query.
    ''' </summary>
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' Matches RefreshFromQB and the "refresh" Operation value that UpdateQB handles through
    ''' RefreshRecords.
    ''' </summary>
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Each entry point replaces this list rather than clearing it. AddRecords and RefreshRecords
    ''' also replace it with a single set while writing one record.
    ''' </summary>
    Public unitOfMeasureSetList As List(Of UnitOfMeasureSet)

    ''' <summary>
    ''' The list starts empty, not Nothing. Enumerating it in a writer before any entry point has
    ''' run therefore writes nothing instead of throwing.
    ''' </summary>
    Public Sub New()
        unitOfMeasureSetList = New List(Of UnitOfMeasureSet)
    End Sub

#Region "Populate"
    ''' <summary>
    ''' Loads all sets from QuickBooks into the database. Returns False on cancel, an empty
    ''' response, status -1, no connection or an exception. Returns True when records were written,
    ''' and also when QuickBooks reports no match, an unsupported feature or any other non-zero
    ''' status, which are only logged.
    ''' </summary>
    Public Function Populate() As Boolean
        ' Exceptions that escape the helpers land in the one Catch at the end. It logs them,
        ' records a NewError and returns False, so a caller sees False rather than an exception
        ' from these steps.
        Try
            glog.LogEntry(gInfo, "Populating UnitOfMeasureSet Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating UnitOfMeasureSet Table.")
            ' Reset here and again just before the write. The writers add one per set they
            ' attempt, failed sets included.
            gRecordSent = 0
            ' A fresh list keeps sets parsed by an earlier call out of this run's write.
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' A cancelled run raises CancelEvent and returns False before anything is written.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' gRetCount is read right after this call as the record count and compared as text.
            ' Only the exact string "0" skips the query; "00" or an empty string would still send
            ' it.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.UnitOfMeasure)

            ' With a record count of "0" no query is sent, and the outcome depends on the message
            ' checks after this block.
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The full table query. The cancel check just after it lets a user stop before
                ' parsing and writing, although the request itself has already gone out.
                SendRequestToQB(TableNameQB, qbTableName.UnitOfMeasure)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response leaves nothing to parse, so it counts as failure before
                ' GetAttributes runs. The log line carries whatever gStatusMessage the request
                ' step left.
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' The gStatusCode and gStatusMessage checks below follow this call and depend on
                ' what it reads from this response. Moving them above it would test an older
                ' status.
                GetAttributes(TableNameQB)

                ' Only "-1" is a hard failure here. Any other non-zero code skips the write and
                ' falls to the message checks after the outer If.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Status 0 means records were returned. Other codes fall through to the message
                ' checks below.
                If gStatusCode = "0" Then
                    'If Ret Count > 0 - Perform Database operations
                    '<---- Database operations here ----->
                    'Trace - Populate element tables
                    TracePopulateSave(TableNameQB, "")
                    '<----- Walk and Sync Tables ----->
                    WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, "", False)

                    '<----- Send records to Database here  ----->
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the total in the writer's RecordEvent. With 40 parsed sets,
                    ' and gRowsAdded and gRowsUpdated starting at 0, the last event reads 40/40
                    ' when every set is written.
                    gtotalRecord = unitOfMeasureSetList.Count
                    gRecordSent = 0
                    ' In delete mode with gTableHasRecords False, the table is either recreated or
                    ' emptied before any row is written. The populate methods then skip their
                    ' existence query when gSupportUserDataField is also False.
                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' Only Populate opens the connection here; RefreshFromQB and UpdateQB do not
                    ' open one themselves.
                    If Not OpenDatabaseConnection() Then
                        ' The log names the missing connection. CancelEvent is raised so a
                        ' listener handles this like an abort.
                        glog.LogEntry(gError, "Error Populating UnitOfMeasureSet Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The writer catches failures per set, and SendResponseToDatabase logs
                    ' anything that escapes. True here therefore means the write ran, not that
                    ' every set reached the table.
                    SendResponseToDatabase()
                    Return True
                End If
            End If

            ' An empty list or an unsupported feature counts as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                glog.LogEntry(gInfo, "UnitOfMeasureSet is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            ' Any other non-zero status is logged as a warning and still returns True.
            glog.LogEntry(gWarning, "Could not populate UnitOfMeasureSet Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            ' The log and NewError both get ex.Message. NewError gets an empty key, since no
            ' single record is involved.
            glog.LogEntry(gError, "Error Populating UnitOfMeasureSet  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating UnitOfMeasureSet  Table. ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "RefreshQB"
    ''' <summary>
    ''' Applies QuickBooks deletions first, then writes the sets that changed since the last run.
    ''' Unlike Populate, a no-match reply returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing UnitOfMeasureSet Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing UnitOfMeasureSet Table.")
            ' As in Populate, the counter and the list are reset so progress and the write cover
            ' only this refresh.
            gRecordSent = 0
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions are handled before the change query. Any failure there is caught inside,
            ' so the refresh continues.
            HandlesDeletedListFromQB()

            ' The change query for the table. Which window of changes it asks for is decided
            ' inside the helper; the parse and write steps below match Populate's.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.UnitOfMeasure)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response returns False before parsing. Deletions that
            ' HandlesDeletedListFromQB already applied stay in the database either way.
            If gResponse = "" Then
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' As in Populate, the status checks below read what this call takes from the response.
            GetAttributes(TableNameQB)

            ' "-1" is the hard failure. Any other non-zero code goes to the message checks in the
            ' Else branch.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then   'Records received.
                'Trace - Populate element tables
                TraceRefreshSave(TableNameQB)
                '<----- Walk and Sync Tables ----->
                WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, "", False)

                '<----- Send records to Database here  ----->
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total in the writer's RecordEvent, as in Populate.
                gtotalRecord = unitOfMeasureSetList.Count
                gRecordSent = 0

                ' The writers upsert by ListID. A set that changed updates its existing row, and a
                ' set created since the last run is inserted.
                SendResponseToDatabase()
                Return True
            Else
                ' No match here means nothing changed since the last populate or refresh.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "UnitOfMeasureSet table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                End If
                ' This check expects the message to carry the table name prefix, unlike the one
                ' above.
                If gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("This feature is not enabled") Then
                    ' Logged at info level, and the result is False, as in the case above.
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
            ' Reached for any other non-zero status, including a no-match reply worded differently
            ' from both texts above.
            glog.LogEntry(gError, "Error Refreshing UnitOfMeasureSet table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing UnitOfMeasureSet table. " & ex.Message, gMyName, False)
            ' NewError gets an empty key here, since no single record is involved.
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the sets deleted in QuickBooks. Depending on two independent flags, it removes them
    ''' from the database, records them as deleted records, or both.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            ' Asks QuickBooks for the deleted entries of this table type. The status check below
            ' reads what GetAttributesListDeleted takes from that reply.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.UnitOfMeasure)
            GetAttributesListDeleted()

            ' Any other code, including no-match, leaves the database as it is, and the Sub ends
            ' without logging.
            If gStatusCode = "0" Then  'Records received.
                '<----- Walk and Sync Tables ----->
                WalkListDeletedRetQueryRs()
                '<----- Send records to Database here  ----->
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim result As Boolean = True
                    ' Entries are handled in turn. An exception on one entry goes to the Catch
                    ' below, which ends this loop, so later entries are not deleted, and the send
                    ' loop after it does not run.
                    For Each obj In gListDeletedRetList
                        ' Child rows are removed before the parent row, all keyed by the deleted
                        ' ListID.
                        DeleteChildRecordFromDB("relatedunitret", obj.ListID)
                        DeleteChildRecordFromDB("defaultunitret", obj.ListID)
                        DeleteListRecordFromDB(TableNameDB, obj.ListID, result)
                        ' The deletion is logged only when result is True after
                        ' DeleteListRecordFromDB.
                        If result Then glog.LogEntry(gInfo, obj.PrintData(), "ListDeleted", False)
                    Next
                End If

                ' Reads the same list as the delete loop, so it covers each deleted entry whether
                ' or not that entry's rows were removed.
                If gSendDeletedRecordsToDatabase Then
                    For Each obj As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(obj)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB UnitOfMeasureSet table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
#End Region

#Region "UpdateQB"
    ''' <summary>
    ''' Pushes database rows to QuickBooks. Rows marked "refresh" are re-read from QuickBooks, and
    ''' rows marked "add" are sent as add requests. Request and response XML are kept per ListID in
    ''' gRequestXmlList and gResponseXmlList. Returns False on cancel or an unexpected error,
    ''' otherwise True even when single records failed.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. UnitOfMeasureSet table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. UnitOfMeasureSet table.")
            ' Reset here. The writers that RefreshRecords and AddRecords run through
            ' SendResponseToDatabase add to it.
            gRecordSent = 0
            ' Each record gets its own request ID, starting at 1. The ID advances for every
            ' record, including failed and skipped ones, so three records get 1, 2 and 3.
            Dim requestID As Integer = 1
            ' New lists for each run, so they hold only this run's pairs. AddRecords adds one
            ' request entry and one response entry per set it sends or rejects, each keyed by the
            ' set's ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' Filled below from the database, not from QuickBooks.
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Sets to refresh are loaded before sets to add, so they are processed first.
            ' dataReaderObject is shared, and each reader is closed before the next query assigns
            ' a new one.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A Nothing reader means no rows in this category, and the loop is skipped.
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempUnitOfMeasureSet = New UnitOfMeasureSet
                    ' SetDataFromDB fills the fields UpdateQB reads later: ListID, UserData and
                    ' Operation.
                    _tempUnitOfMeasureSet.SetDataFromDB(dataReaderObject)
                    unitOfMeasureSetList.Add(_tempUnitOfMeasureSet)
                Loop
                dataReaderObject.Close()
            End If

            ' The same load for rows waiting to be added. Their sets follow the refresh sets in
            ' the list.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempUnitOfMeasureSet = New UnitOfMeasureSet
                    _tempUnitOfMeasureSet.SetDataFromDB(dataReaderObject)
                    unitOfMeasureSetList.Add(_tempUnitOfMeasureSet)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child units are loaded for each set by its ListID before anything is sent to
            ' QuickBooks.
            For Each _tempUnitOfMeasureSet In unitOfMeasureSetList
                ' Each child reader is opened and closed within one iteration, so only one reader
                ' is open on dataReaderObject at a time.
                dataReaderObject = GetDataRecordsByTableChildName("relatedunitret", _tempUnitOfMeasureSet.ListID)
                Do While dataReaderObject.Read
                    Dim dataTemp = New RelatedUnitRet
                    dataTemp.SetDataFromDB(dataReaderObject)
                    _tempUnitOfMeasureSet.relatedUnitRetList.Add(dataTemp)
                Loop
                dataReaderObject.Close()

                ' Default units load the same way, after the related units.
                dataReaderObject = GetDataRecordsByTableChildName("defaultunitret", _tempUnitOfMeasureSet.ListID)
                Do While dataReaderObject.Read
                    Dim dataTemp = New DefaultUnitRet
                    dataTemp.SetDataFromDB(dataReaderObject)
                    _tempUnitOfMeasureSet.defaultUnitRetList.Add(dataTemp)
                Loop
                dataReaderObject.Close()
                ' Cancel is checked once per set, after both child loads.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            '<----- Set record counts for status bar  ----->
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            '<----- Send records to QuickBooks ----->
            For Each _tempUnitOfMeasureSet In unitOfMeasureSetList
                ' The enclosing For Each keeps enumerating the list it started with. AddRecords
                ' and RefreshRecords may therefore replace unitOfMeasureSetList with a one-item
                ' list without disturbing this loop, but an index-based loop over the field would
                ' break.
                Try
                    ' Both globals must be set before the call. RefreshRecords queries QuickBooks
                    ' by gIDKEYUpdating, and both paths copy gUserData onto the set rebuilt from
                    ' the response because the walk does not read UserData.
                    gIDKEYUpdating = _tempUnitOfMeasureSet.ListID
                    gUserData = _tempUnitOfMeasureSet.UserData
                    ' Only "add" and "refresh" are acted on. Any other Operation value is skipped
                    ' but still uses up a request ID.
                    If _tempUnitOfMeasureSet.Operation = "add" Then
                        ' AddRecords receives the current requestID and writes it into the request
                        ' header.
                        AddRecords(_tempUnitOfMeasureSet, requestID)
                    End If
                    If _tempUnitOfMeasureSet.Operation = "refresh" Then
                        ' RefreshRecords takes the ListID from gIDKEYUpdating, set above. Its
                        ' parameter serves only its error log.
                        RefreshRecords(_tempUnitOfMeasureSet)
                    End If
                    requestID = requestID + 1
                Catch ex As Exception
                    requestID = requestID + 1
                    ' Once the assignment above has run, gIDKEYUpdating holds this set's ListID,
                    ' so NewError is keyed to the failed set.
                    glog.LogEntry(gError, "Error Updating QuickBooks UnitOfMeasureSet table. ListID:" & _tempUnitOfMeasureSet.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' Continue For skips the cancel check for this record, so cancel is seen after
                    ' the next record.
                    Continue For
                End Try
                ' Returning here also skips TraceUpdateSave below, so it runs only when every
                ' record was processed.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'Increment table process date time.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            ' Reached for failures outside the per-set Try, such as the database loads or the
            ' count lookup. The whole update then returns False.
            glog.LogEntry(gError, "Error Updating QuickBooks UnitOfMeasureSet table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Re-reads one set from QuickBooks by gIDKEYUpdating, writes it back to the database and marks
    ''' its Operation field as Refreshed. Errors are logged and reported, never thrown to the
    ''' caller.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempUnitOfMeasureSet As UnitOfMeasureSet)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Queries QuickBooks for one set by gIDKEYUpdating. UpdateQB sets that global to the
            ' set's ListID just before the call.
            SendRequestToQB_ListID(TableNameQB, qbTableName.UnitOfMeasure, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' A response is usable when the severity is anything but Error and the text is
            ' non-empty.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                unitOfMeasureSetList = New List(Of UnitOfMeasureSet)
                ' gResponse is passed explicitly with _AddRs False, so the walk looks for
                ' UnitOfMeasureSetQueryRs. Because gResponse is non-empty here, passing an empty
                ' string would parse the same text.
                WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, gResponse, False)
                ' First throws if the response held no UnitOfMeasureSetRet, and the Catch below
                ' then logs the ListID.
                unitOfMeasureSetList.First.UserData = gUserData
                ' The writers find the row by ListID and update it with the values QuickBooks
                ' returned.
                SendResponseToDatabase()
                ' Every SetOperationFieldListID call in this class is preceded by an assignment to
                ' gOperationResult. The call itself takes only the table and a ListID.
                gOperationResult = "Refreshed"
                ' Marked by the ListID that came back, which matches gIDKEYUpdating when
                ' QuickBooks returns the requested set.
                SetOperationFieldListID(TableNameDB, unitOfMeasureSetList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' In the no-match case both the warning and the error entry below are logged.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "UnitOfMeasureSet is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                ' Every unusable reply is logged at error level and recorded with NewError keyed
                ' by gIDKEYUpdating. The Operation field is left unchanged on this branch.
                glog.LogEntry(gError, "Error Refreshing database UnitOfMeasureSet Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            ' Logs the parameter's ListID, which equals gIDKEYUpdating when UpdateQB is the
            ' caller.
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. UnitOfMeasureSet table. ListID:" & _tempUnitOfMeasureSet.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one set as an add request with the given request ID. A set that fails
    ''' CheckBeforeSend_AddRq is not sent, and its error text is stored as the response.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempUnitOfMeasureSet As UnitOfMeasureSet, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' A cancel here adds nothing to gRequestXmlList or gResponseXmlList for this set, and
            ' UpdateQB still advances the request ID.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim test As String = ""

            ' An empty string means the set passed the checks; anything else is the error text.
            test = _tempUnitOfMeasureSet.CheckBeforeSend_AddRq()
            If test = "" Then
                'Build header
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' Adds the set's body after the header and returns "" on success, or the error
                ' text otherwise.
                Dim err As String = _tempUnitOfMeasureSet.BuildXml_AddRq()
                ' BuildXml_AddRq has logged and recorded its error; the row is marked as a failed
                ' add and nothing is sent.
                If err <> "" Then
                    ' Stored so the request and response lists stay paired by ListID even for a
                    ' request that was never sent.
                    gRequestXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, err))
                    gOperationResult = "Error"
                    ' Unlike the CheckBeforeSend failure further down, this path sets the
                    ' Operation field whatever gSetOperationFieldToResult is.
                    SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                ' The footer follows the body so the request is complete before it is sent.
                BuildXmlTableFooterAddRq(TableNameQB)

                '<===== Send the Request to the gateway, Get Response.
                gResponse = gXmlBuilder.NewSendRequest()
                ' The checks that follow test gResponseQBError, gStatusSeverity and gStatusMessage
                ' once this call has read the add reply.
                GetAttributesFromAddRs(TableNameQB)

                ' A QuickBooks error text overrides the status severity as the operation result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    ' Every later path that calls SetOperationFieldListID first overwrites this
                    ' value. The severity is kept only when the add succeeds with both
                    ' gRefreshDatabase and gSetOperationFieldToResult off.
                    gOperationResult = gStatusSeverity
                End If

                ' The request and response are kept whether or not the add succeeded.
                gRequestXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gResponse))
                ' gRecordAdded counts only the adds that succeeded, and is the count shown in
                ' RecordEvent.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Populate element tables
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The stored row is keyed by the ListID from the database, while the row
                        ' written next uses the ListID in the add response. Deleting first keeps
                        ' the old row from remaining beside the new one when the two differ. The
                        ' Operation field is then set on the new ListID.
                        DeleteListRecordFromDB(TableNameDB, _tempUnitOfMeasureSet.ListID, False)
                        ' The one-item list replaces the field, so SendResponseToDatabase writes
                        ' only the set from the reply.
                        unitOfMeasureSetList = New List(Of UnitOfMeasureSet)
                        ' _AddRs True points the walk at UnitOfMeasureSetAddRs, where the add
                        ' reply holds the new set.
                        WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, gResponse, True)
                        unitOfMeasureSetList.First.UserData = gUserData
                        ' The old row was deleted just above, so the set is written under the
                        ' ListID QuickBooks returned.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, unitOfMeasureSetList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the Operation field is set only when
                        ' gSetOperationFieldToResult is on. The failure branch below sets it in
                        ' every case.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            ' Marks the ListID from the database, because no set was rebuilt from
                            ' the reply on this path.
                            SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)
                        End If
                    End If
                Else
                    ' Keyed by gIDKEYUpdating, which UpdateQB set to this set's ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: UnitOfMeasureSet. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    ' On a failed send the Operation field is set to "Error" whatever
                    ' gSetOperationFieldToResult is.
                    SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The validation text is stored as the response, so the two lists stay paired by
                ' ListID for a set that was never sent.
                gRequestXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, test))
                glog.LogEntry(gError, "UnitOfMeasureSet table. ListID: " & _tempUnitOfMeasureSet.ListID & ". Error . " & test, gMyName, False)
                ' Only for this validation failure does setting the Operation field depend on
                ' gSetOperationFieldToResult. The build failure above sets it regardless.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)
                End If
                NewError(TableNameQB, "AddRecords", test, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions from building, sending or writing end here, so UpdateQB's own Catch is
            ' not reached and its loop goes on to the next set.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. UnitOfMeasureSet table. ListID:" & _tempUnitOfMeasureSet.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "SendResponseToDatabase"
    ''' <summary>
    ''' Dispatches on gDatabaseSchema.DbType. Both SQL Server types share one path, and any other
    ''' type writes nothing. Exceptions are only logged, so callers still go on as if the write
    ''' succeeded.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' Each writer reads unitOfMeasureSetList, so the caller fills that field before
            ' calling.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select

        Catch ex As Exception
            ' Only logged. No NewError is recorded, unlike most other Catch blocks in this class.
            glog.LogEntry(gError, "Error Sending UnitOfMeasureSet Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every set in unitOfMeasureSetList to Access. A set is updated when a row with its
    ''' ListID exists and inserted otherwise; child rows follow when gSupportSubTablesPopulate is
    ''' set. A failure on one set is logged and the loop moves on. Cancel exits at once and leaves
    ''' rows already written in place.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim selectSQL As String = ""
        Dim sqlStr As String = ""
        Dim sqlStrColumns As String = ""
        Dim sqlStrData As String = ""
        Dim recordCount As Object = 0
        Dim childCountRelatedUnitRet As Long = 0
        Dim childCountDefaultUnitRet As Long = 0
        ' Enumerates the field as the caller left it: all parsed sets from Populate or
        ' RefreshFromQB, or the single set from RefreshRecords or AddRecords.
        For Each _unitOfMeasureSet In unitOfMeasureSetList
            Try
                ' A cancel here ends the whole method, so the child-table pass never runs, even
                ' for sets already written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before any SQL runs, so sets that fail are included.
                gRecordSent = gRecordSent + 1
                ' Reset for each set, so the Catch logs only this set's statement, or an empty
                ' string when the existence query failed.
                sqlStr = ""
                RaiseEvent StatusEvent("Sending to database: UnitOfMeasureSet")

                'Access - Older version does not have user data
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    selectSQL = "SELECT COUNT(*) FROM unitofmeasureset WHERE ListID = @ListID"
                    ' commandAccess is a shared field. This command is replaced by the UPDATE or
                    ' INSERT command built below.
                    commandAccess = New OleDbCommand(selectSQL, oConnAccess)
                    ' A Nothing ListID becomes an empty string so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_unitOfMeasureSet.ListID, ""))
                    ' The Object result is compared with 0 through late binding, since each
                    ' provider returns its own numeric type for COUNT(*).
                    recordCount = commandAccess.ExecuteScalar 'If DBNull, throws exception.
                End If

                ' recordCount keeps its earlier value when the existence query above is skipped.
                ' The condition uses only globals this loop does not change, so skipping it leaves
                ' recordCount at 0 and every set is inserted, as for a table emptied in delete
                ' mode.
                If recordCount > 0 Then 'Record exist.	
                    ' The SET list is assembled from the set's fields. Each optional field adds
                    ' its assignment and parameter together.
                    sqlStr = "UPDATE unitofmeasureset Set "
                    ' A new command for each statement. Its connection, type and text are set at
                    ' the end of the With block.
                    commandAccess = New OleDbCommand()
                    ' OleDb ignores placeholder names and binds parameters by position. Each
                    ' AddWithValue must stay in the same order as its placeholder in sqlStr, and
                    ' @ListID is added last because the WHERE clause comes last.
                    With commandAccess
                        .Parameters.Clear()
                        ' Only the first SET assignment has no leading comma. When TimeCreated is
                        ' empty, the comma left after "Set" is removed before the WHERE is
                        ' appended.
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A time that
                            ' fails to parse throws, and the Catch skips this set's row.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStr = sqlStr & "TimeCreated=@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStr = sqlStr & ",TimeModified=@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStr = sqlStr & ",EditSequence=@EditSequence"
                        End If
                        ' Name, UnitOfMeasureType, BaseUnitName and BaseUnitAbbreviation are
                        ' always assigned, as NULL when empty, so an update clears them. The other
                        ' columns are left unchanged when their value is empty.
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                        Else
                            ' DBNull.Value rather than an empty string, so the column is written
                            ' as NULL.
                            .Parameters.AddWithValue("@Name", DBNull.Value)
                        End If
                        ' Appended unconditionally, so from here on the SET list is never empty.
                        sqlStr = sqlStr & ",Name=@Name"
                        If _unitOfMeasureSet.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false", in any case. Other
                            ' text throws, and the Catch below skips this set.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStr = sqlStr & ",IsActive=@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasureType", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",UnitOfMeasureType=@UnitOfMeasureType"
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                        Else
                            .Parameters.AddWithValue("@BaseUnitName", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitName=@BaseUnitName"
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                        Else
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        ' UserData is written only when non-empty. A set walked from a QuickBooks
                        ' response keeps the stored value unless gUserData was copied onto it
                        ' first.
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStr = sqlStr & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified present, the text
                        ' begins "UPDATE unitofmeasureset Set ,TimeModified=@TimeModified". The
                        ' Replace turns this into "UPDATE unitofmeasureset Set
                        ' TimeModified=@TimeModified".
                        sqlStr = sqlStr.Replace("UPDATE unitofmeasureset Set ,", "UPDATE unitofmeasureset Set ")
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStr = sqlStr & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    ' The affected-row count is not read. gRowsUpdated goes up by one for each
                    ' UPDATE run.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' The column and value lists are built side by side, one entry per non-empty
                    ' field, so their orders match each other and the parameter order.
                    sqlStrColumns = ""
                    sqlStrData = ""
                    sqlStr = "INSERT INTO unitofmeasureset ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only INSERT column with no leading comma. The column and
                        ' value lists are well formed only when ListID is non-empty.
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStrColumns = sqlStrColumns & "ListID"
                            sqlStrData = sqlStrData & "@ListID"
                        End If
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStrColumns = sqlStrColumns & ",TimeCreated"
                            sqlStrData = sqlStrData & ",@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStrColumns = sqlStrColumns & ",TimeModified"
                            sqlStrData = sqlStrData & ",@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStrColumns = sqlStrColumns & ",EditSequence"
                            sqlStrData = sqlStrData & ",@EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                            sqlStrColumns = sqlStrColumns & ",Name"
                            sqlStrData = sqlStrData & ",@Name"
                        End If
                        If _unitOfMeasureSet.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStrColumns = sqlStrColumns & ",IsActive"
                            sqlStrData = sqlStrData & ",@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                            sqlStrColumns = sqlStrColumns & ",UnitOfMeasureType"
                            sqlStrData = sqlStrData & ",@UnitOfMeasureType"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitName"
                            sqlStrData = sqlStrData & ",@BaseUnitName"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitAbbreviation"
                            sqlStrData = sqlStrData & ",@BaseUnitAbbreviation"
                        End If
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStrColumns = sqlStrColumns & ",UserData"
                            sqlStrData = sqlStrData & ",@UserData"
                        End If
                        ' Example: a set with only ListID, Name and IsActive gives "INSERT INTO
                        ' unitofmeasureset ( ListID,Name,IsActive ) VALUES (
                        ' @ListID,@Name,@IsActive )", with the parameters added in that same
                        ' order.
                        sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    ' Empty fields are left out of the INSERT, so those columns take the table's
                    ' defaults.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsAdded goes up by one for each INSERT run.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress is rows added plus rows updated against gtotalRecord. gRowsAdded and
                ' gRowsUpdated are not reset in this method.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Running totals of child rows. They serve as the total argument of
                ' ChildRecordEvent below.
                childCountRelatedUnitRet = childCountRelatedUnitRet + _unitOfMeasureSet.relatedUnitRetList.Count
                childCountDefaultUnitRet = childCountDefaultUnitRet + _unitOfMeasureSet.defaultUnitRetList.Count
            Catch ex As Exception
                ' The message includes sqlStr, so the failing statement text appears in the log
                ' beside the ListID.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
        ' Child rows are written only after every parent row has been sent. For each set that has
        ' children, its existing child rows are deleted by ListID and then reinserted. A set that
        ' arrives with no children keeps whatever child rows it already had. Default units are
        ' written before related units.
        If gSupportSubTablesPopulate Then
            ' A second pass that starts after every parent row has been tried, so no child insert
            ' runs before its parent's write in this run.
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try
                        ' A cancel here ends the method. It skips the remaining sets' default
                        ' units and the whole related-unit pass.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' If this delete throws, the Catch skips this set's default units and the
                        ' loop moves to the next set.
                        DeleteChildRecordFromDB("defaultunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("DefaultUnit")
                        RaiseEvent StatusEvent("Sending to database: DefaultUnit")
                        ' Restarts at 0 for each set, so ChildRecordEvent counts within one set.
                        Dim childRecordCount As Long = 0
                        For Each _DefaultUnitRet In _unitOfMeasureSet.defaultUnitRetList
                            childRecordCount = childRecordCount + 1
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountDefaultUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO defaultunitret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' UnitUsedFor is the only default-unit column with no leading
                                ' comma, so the lists are well formed only when it is non-empty.
                                If _DefaultUnitRet.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", _DefaultUnitRet.UnitUsedFor)
                                    sqlStrColumns = sqlStrColumns & "UnitUsedFor"
                                    sqlStrData = sqlStrData & "@UnitUsedFor"
                                End If
                                If _DefaultUnitRet.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", _DefaultUnitRet.Unit)
                                    sqlStrColumns = sqlStrColumns & ",Unit"
                                    sqlStrData = sqlStrData & ",@Unit"
                                End If
                                ' PARENT_IDKEY carries the set's ListID, which the walk copied in.
                                If _DefaultUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _DefaultUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                ' SeqNum -1 means unset. The walk numbers units from 1 in document
                                ' order, so a set with three default units gets 1, 2 and 3. The
                                ' value is sent as text.
                                If _DefaultUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _DefaultUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Example with all four fields: "INSERT INTO defaultunitret (
                                ' UnitUsedFor,Unit,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @UnitUsedFor,@Unit,@PARENT_IDKEY,@SeqNum )".
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            ' Each child row is its own command. A failure stops the rest of this
                            ' set's default units, and its old rows stay deleted.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        ' An empty table name signals that this set's child rows are done.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The logged sqlStr is the child insert that failed, or an earlier
                        ' statement if the delete itself threw.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
            ' Related units follow the same delete-then-insert pattern as the default units.
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Removes the set's old related-unit rows by ListID before the new ones go
                        ' in.
                        DeleteChildRecordFromDB("relatedunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("RelatedUnit")
                        RaiseEvent StatusEvent("Sending to database: RelatedUnit")
                        Dim childRecordCount As Long = 0
                        For Each _RelatedUnitRet In _unitOfMeasureSet.relatedUnitRetList
                            childRecordCount = childRecordCount + 1
                            ' The total is the sum over all sets from the parent pass. Sets with 4
                            ' and 1 related units give 1/5 to 4/5, then 1/5.
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountRelatedUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO relatedunitret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' Name is the only related-unit column with no leading comma.
                                If _RelatedUnitRet.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", _RelatedUnitRet.Name)
                                    sqlStrColumns = sqlStrColumns & "Name"
                                    sqlStrData = sqlStrData & "@Name"
                                End If
                                If _RelatedUnitRet.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", _RelatedUnitRet.Abbreviation)
                                    sqlStrColumns = sqlStrColumns & ",Abbreviation"
                                    sqlStrData = sqlStrData & ",@Abbreviation"
                                End If
                                If _RelatedUnitRet.ConversionRatio <> "" Then
                                    ' Convert.ToDecimal parses with the current culture, so the
                                    ' ratio text must use that culture's decimal separator. A
                                    ' failure stops this set's remaining related units, after its
                                    ' old rows were already deleted.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(_RelatedUnitRet.ConversionRatio))
                                    sqlStrColumns = sqlStrColumns & ",ConversionRatio"
                                    sqlStrData = sqlStrData & ",@ConversionRatio"
                                End If
                                If _RelatedUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _RelatedUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                If _RelatedUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _RelatedUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Example: with only Name, Abbreviation and ConversionRatio, the
                                ' text is "INSERT INTO relatedunitret (
                                ' Name,Abbreviation,ConversionRatio ) VALUES (
                                ' @Name,@Abbreviation,@ConversionRatio )".
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs this set's ListID with the statement text. The loop then moves to
                        ' the next set's related units.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the Access path. SqlClient binds parameters by name, so here the order of the
    ''' AddWithValue calls does not matter.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim selectSQL As String = ""
        Dim sqlStr As String = ""
        Dim sqlStrColumns As String = ""
        Dim sqlStrData As String = ""
        Dim recordCount As Object = 0
        Dim childCountRelatedUnitRet As Long = 0
        Dim childCountDefaultUnitRet As Long = 0
        ' Enumerates the same field as the Access path, with the same Try around each set.
        For Each _unitOfMeasureSet In unitOfMeasureSetList
            Try
                ' As in Access, a cancel ends the method and the child pass does not run.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the SQL, so sets that fail are included.
                gRecordSent = gRecordSent + 1
                sqlStr = ""
                RaiseEvent StatusEvent("Sending to database: UnitOfMeasureSet")

                'SQL may or may not have user data
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    selectSQL = "SELECT COUNT(*) FROM unitofmeasureset WHERE ListID = @ListID"
                    ' commandSQL is a shared field, replaced below by the UPDATE or INSERT
                    ' command.
                    commandSQL = New SqlCommand(selectSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_unitOfMeasureSet.ListID, ""))
                    ' SQL Server returns COUNT(*) as an Int32, which the late-bound test below
                    ' compares with 0.
                    recordCount = commandSQL.ExecuteScalar 'If DBNull, throws exception.
                End If
                ' As in the Access path, recordCount stays 0 when the existence query is skipped,
                ' so every set is inserted.
                If recordCount > 0 Then 'Record exist.	
                    ' The SET assembly matches the Access path, including the NULLs for the four
                    ' text columns.
                    sqlStr = "UPDATE unitofmeasureset Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        ' As in the Access path, a comma left after "Set" by an empty TimeCreated
                        ' is removed before the WHERE is appended.
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStr = sqlStr & "TimeCreated=@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStr = sqlStr & ",TimeModified=@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStr = sqlStr & ",EditSequence=@EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                        Else
                            ' Written as NULL, so an update clears a stored Name when the set has
                            ' none.
                            .Parameters.AddWithValue("@Name", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",Name=@Name"
                        If _unitOfMeasureSet.IsActive <> "" Then
                            ' Passed as a Boolean, as in the Access path.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStr = sqlStr & ",IsActive=@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasureType", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",UnitOfMeasureType=@UnitOfMeasureType"
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                        Else
                            .Parameters.AddWithValue("@BaseUnitName", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitName=@BaseUnitName"
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                        Else
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStr = sqlStr & ",UserData=@UserData"
                        End If
                        sqlStr = sqlStr.Replace("UPDATE unitofmeasureset Set ,", "UPDATE unitofmeasureset Set ")
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStr = sqlStr & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    ' The affected-row count is not read. One UPDATE run counts as one updated
                    ' row.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    sqlStrColumns = ""
                    sqlStrData = ""
                    ' The INSERT uses the same column order as the Access path.
                    sqlStr = "INSERT INTO unitofmeasureset ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStrColumns = sqlStrColumns & "ListID"
                            sqlStrData = sqlStrData & "@ListID"
                        End If
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStrColumns = sqlStrColumns & ",TimeCreated"
                            sqlStrData = sqlStrData & ",@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStrColumns = sqlStrColumns & ",TimeModified"
                            sqlStrData = sqlStrData & ",@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStrColumns = sqlStrColumns & ",EditSequence"
                            sqlStrData = sqlStrData & ",@EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                            sqlStrColumns = sqlStrColumns & ",Name"
                            sqlStrData = sqlStrData & ",@Name"
                        End If
                        If _unitOfMeasureSet.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStrColumns = sqlStrColumns & ",IsActive"
                            sqlStrData = sqlStrData & ",@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                            sqlStrColumns = sqlStrColumns & ",UnitOfMeasureType"
                            sqlStrData = sqlStrData & ",@UnitOfMeasureType"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitName"
                            sqlStrData = sqlStrData & ",@BaseUnitName"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitAbbreviation"
                            sqlStrData = sqlStrData & ",@BaseUnitAbbreviation"
                        End If
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStrColumns = sqlStrColumns & ",UserData"
                            sqlStrData = sqlStrData & ",@UserData"
                        End If
                        ' Example: ListID and Name only give "INSERT INTO unitofmeasureset (
                        ' ListID,Name ) VALUES ( @ListID,@Name )".
                        sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' One INSERT run counts as one added row.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' The same progress pair as the Access path.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                childCountRelatedUnitRet = childCountRelatedUnitRet + _unitOfMeasureSet.relatedUnitRetList.Count
                childCountDefaultUnitRet = childCountDefaultUnitRet + _unitOfMeasureSet.defaultUnitRetList.Count
            Catch ex As Exception
                ' The log includes the statement text built so far for this set.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
        ' The child pass runs after all parents, default units first, as in Access.
        If gSupportSubTablesPopulate Then
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old default-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("defaultunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("DefaultUnit")
                        RaiseEvent StatusEvent("Sending to database: DefaultUnit")
                        Dim childRecordCount As Long = 0
                        For Each _DefaultUnitRet In _unitOfMeasureSet.defaultUnitRetList
                            childRecordCount = childRecordCount + 1
                            ' Counts within this set against the total over all sets.
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountDefaultUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO defaultunitret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                If _DefaultUnitRet.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", _DefaultUnitRet.UnitUsedFor)
                                    sqlStrColumns = sqlStrColumns & "UnitUsedFor"
                                    sqlStrData = sqlStrData & "@UnitUsedFor"
                                End If
                                If _DefaultUnitRet.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", _DefaultUnitRet.Unit)
                                    sqlStrColumns = sqlStrColumns & ",Unit"
                                    sqlStrData = sqlStrData & ",@Unit"
                                End If
                                If _DefaultUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _DefaultUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                If _DefaultUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _DefaultUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Same column order as the Access child insert.
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old related-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("relatedunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("RelatedUnit")
                        RaiseEvent StatusEvent("Sending to database: RelatedUnit")
                        Dim childRecordCount As Long = 0
                        For Each _RelatedUnitRet In _unitOfMeasureSet.relatedUnitRetList
                            childRecordCount = childRecordCount + 1
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountRelatedUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO relatedunitret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                If _RelatedUnitRet.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", _RelatedUnitRet.Name)
                                    sqlStrColumns = sqlStrColumns & "Name"
                                    sqlStrData = sqlStrData & "@Name"
                                End If
                                If _RelatedUnitRet.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", _RelatedUnitRet.Abbreviation)
                                    sqlStrColumns = sqlStrColumns & ",Abbreviation"
                                    sqlStrData = sqlStrData & ",@Abbreviation"
                                End If
                                If _RelatedUnitRet.ConversionRatio <> "" Then
                                    ' Parsed with the current culture. A failure ends this set's
                                    ' related units after its old rows were deleted.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(_RelatedUnitRet.ConversionRatio))
                                    sqlStrColumns = sqlStrColumns & ",ConversionRatio"
                                    sqlStrData = sqlStrData & ",@ConversionRatio"
                                End If
                                If _RelatedUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _RelatedUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                If _RelatedUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _RelatedUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Same column order as the Access related-unit insert.
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs and moves on to the next set's related units.
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the SQL Server path, using MySqlCommand with @-prefixed parameters.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim selectSQL As String = ""
        Dim sqlStr As String = ""
        Dim sqlStrColumns As String = ""
        Dim sqlStrData As String = ""
        Dim recordCount As Object = 0
        Dim childCountRelatedUnitRet As Long = 0
        Dim childCountDefaultUnitRet As Long = 0
        ' Enumerates the same field as the other writers, with one Try per set.
        For Each _unitOfMeasureSet In unitOfMeasureSetList
            Try
                ' A cancel ends the method and skips the child pass.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the SQL, failed sets included.
                gRecordSent = gRecordSent + 1
                sqlStr = ""
                RaiseEvent StatusEvent("Sending to database: UnitOfMeasureSet")

                'MySql may or may not have user data
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    selectSQL = "SELECT COUNT(*) FROM unitofmeasureset WHERE ListID = @ListID"
                    ' MySqlCommand matches the @-prefixed parameters by name.
                    commandMySQL = New MySqlCommand(selectSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_unitOfMeasureSet.ListID, ""))
                    ' MySQL returns COUNT(*) as a 64-bit integer. The late-bound comparison below
                    ' handles it the same way as the other providers' types.
                    recordCount = commandMySQL.ExecuteScalar() 'If DBNull, throws exception.
                End If
                ' With the existence query skipped, recordCount keeps 0 and the set is inserted.
                If recordCount > 0 Then 'Record exist.	
                    sqlStr = "UPDATE unitofmeasureset Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStr = sqlStr & "TimeCreated=@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStr = sqlStr & ",TimeModified=@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStr = sqlStr & ",EditSequence=@EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                        Else
                            ' An empty Name is written as NULL, as in the Access and SQL Server
                            ' paths.
                            .Parameters.AddWithValue("@Name", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",Name=@Name"
                        If _unitOfMeasureSet.IsActive <> "" Then
                            ' Passed as a Boolean, as in the Access and SQL Server paths.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStr = sqlStr & ",IsActive=@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasureType", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",UnitOfMeasureType=@UnitOfMeasureType"
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                        Else
                            .Parameters.AddWithValue("@BaseUnitName", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitName=@BaseUnitName"
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                        Else
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", DBNull.Value)
                        End If
                        sqlStr = sqlStr & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStr = sqlStr & ",UserData=@UserData"
                        End If
                        ' Removes the comma left after "Set" when TimeCreated is empty, so the
                        ' statement starts with the first assignment.
                        sqlStr = sqlStr.Replace("UPDATE unitofmeasureset Set ,", "UPDATE unitofmeasureset Set ")
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStr = sqlStr & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    ' The affected-row count is not read. One UPDATE run counts as one updated
                    ' row.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    sqlStrColumns = ""
                    sqlStrData = ""
                    sqlStr = "INSERT INTO unitofmeasureset ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _unitOfMeasureSet.ListID)
                            sqlStrColumns = sqlStrColumns & "ListID"
                            sqlStrData = sqlStrData & "@ListID"
                        End If
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated))
                            sqlStrColumns = sqlStrColumns & ",TimeCreated"
                            sqlStrData = sqlStrData & ",@TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified))
                            sqlStrColumns = sqlStrColumns & ",TimeModified"
                            sqlStrData = sqlStrData & ",@TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _unitOfMeasureSet.EditSequence)
                            sqlStrColumns = sqlStrColumns & ",EditSequence"
                            sqlStrData = sqlStrData & ",@EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.AddWithValue("@Name", _unitOfMeasureSet.Name)
                            sqlStrColumns = sqlStrColumns & ",Name"
                            sqlStrData = sqlStrData & ",@Name"
                        End If
                        If _unitOfMeasureSet.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_unitOfMeasureSet.IsActive))
                            sqlStrColumns = sqlStrColumns & ",IsActive"
                            sqlStrData = sqlStrData & ",@IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType)
                            sqlStrColumns = sqlStrColumns & ",UnitOfMeasureType"
                            sqlStrData = sqlStrData & ",@UnitOfMeasureType"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.AddWithValue("@BaseUnitName", _unitOfMeasureSet.BaseUnitName)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitName"
                            sqlStrData = sqlStrData & ",@BaseUnitName"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation)
                            sqlStrColumns = sqlStrColumns & ",BaseUnitAbbreviation"
                            sqlStrData = sqlStrData & ",@BaseUnitAbbreviation"
                        End If
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _unitOfMeasureSet.UserData)
                            sqlStrColumns = sqlStrColumns & ",UserData"
                            sqlStrData = sqlStrData & ",@UserData"
                        End If
                        ' Example: ListID, Name and BaseUnitName give "INSERT INTO
                        ' unitofmeasureset ( ListID,Name,BaseUnitName ) VALUES (
                        ' @ListID,@Name,@BaseUnitName )".
                        sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' The same progress pair as the other writers.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                childCountRelatedUnitRet = childCountRelatedUnitRet + _unitOfMeasureSet.relatedUnitRetList.Count
                childCountDefaultUnitRet = childCountDefaultUnitRet + _unitOfMeasureSet.defaultUnitRetList.Count
            Catch ex As Exception
                ' The log includes this set's ListID and statement text.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
        ' The child pass runs after all parents, default units first.
        If gSupportSubTablesPopulate Then
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old default-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("defaultunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("DefaultUnit")
                        RaiseEvent StatusEvent("Sending to database: DefaultUnit")
                        Dim childRecordCount As Long = 0
                        For Each _DefaultUnitRet In _unitOfMeasureSet.defaultUnitRetList
                            childRecordCount = childRecordCount + 1
                            ' Counts within this set against the total over all sets.
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountDefaultUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO defaultunitret ( "
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                If _DefaultUnitRet.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", _DefaultUnitRet.UnitUsedFor)
                                    sqlStrColumns = sqlStrColumns & "UnitUsedFor"
                                    sqlStrData = sqlStrData & "@UnitUsedFor"
                                End If
                                If _DefaultUnitRet.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", _DefaultUnitRet.Unit)
                                    sqlStrColumns = sqlStrColumns & ",Unit"
                                    sqlStrData = sqlStrData & ",@Unit"
                                End If
                                If _DefaultUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _DefaultUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                If _DefaultUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _DefaultUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Same column order as the other default-unit inserts.
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old related-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("relatedunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("RelatedUnit")
                        RaiseEvent StatusEvent("Sending to database: RelatedUnit")
                        Dim childRecordCount As Long = 0
                        For Each _RelatedUnitRet In _unitOfMeasureSet.relatedUnitRetList
                            childRecordCount = childRecordCount + 1
                            ' Counts within this set against the related-unit total over all sets.
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountRelatedUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO relatedunitret ( "
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                If _RelatedUnitRet.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", _RelatedUnitRet.Name)
                                    sqlStrColumns = sqlStrColumns & "Name"
                                    sqlStrData = sqlStrData & "@Name"
                                End If
                                If _RelatedUnitRet.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", _RelatedUnitRet.Abbreviation)
                                    sqlStrColumns = sqlStrColumns & ",Abbreviation"
                                    sqlStrData = sqlStrData & ",@Abbreviation"
                                End If
                                If _RelatedUnitRet.ConversionRatio <> "" Then
                                    ' Parsed with the current culture, as in the other paths.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(_RelatedUnitRet.ConversionRatio))
                                    sqlStrColumns = sqlStrColumns & ",ConversionRatio"
                                    sqlStrData = sqlStrData & ",@ConversionRatio"
                                End If
                                If _RelatedUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _RelatedUnitRet.PARENT_IDKEY)
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",@PARENT_IDKEY"
                                End If
                                If _RelatedUnitRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _RelatedUnitRet.SeqNum.ToString())
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",@SeqNum"
                                End If
                                ' Same column order as the other related-unit inserts.
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs and moves on to the next set.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the other paths with Oracle syntax. The UPDATE here skips empty text columns
    ''' instead of nulling them.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim selectSQL As String = ""
        Dim sqlStr As String = ""
        Dim sqlStrColumns As String = ""
        Dim sqlStrData As String = ""
        Dim recordCount As Object = 0
        Dim childCountRelatedUnitRet As Long = 0
        Dim childCountDefaultUnitRet As Long = 0
        ' Enumerates the same field as the other writers, with one Try per set.
        For Each _unitOfMeasureSet In unitOfMeasureSetList
            Try
                ' A cancel ends the method and skips the child pass.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the SQL, failed sets included.
                gRecordSent = gRecordSent + 1
                sqlStr = ""
                RaiseEvent StatusEvent("Sending to database: UnitOfMeasureSet")

                'Oracle may or may not have user data
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Oracle uses :name placeholders, and the parameter name is given without the
                    ' colon.
                    selectSQL = "SELECT COUNT(*) FROM unitofmeasureset WHERE ListID = :ListID"
                    ' commandOracle is a shared field, replaced below by the UPDATE or INSERT
                    ' command.
                    commandOracle = New OracleCommand(selectSQL, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_unitOfMeasureSet.ListID, "")))
                    ' ODP.NET returns COUNT(*) as a Decimal. The late-bound test below compares it
                    ' with 0.
                    recordCount = commandOracle.ExecuteScalar() 'If DBNull, throws exception.
                End If
                ' With the existence query skipped, recordCount keeps 0 and the set is inserted.
                If recordCount > 0 Then 'Record exist.	
                    sqlStr = "UPDATE unitofmeasureset Set "
                    commandOracle = New OracleCommand()
                    ' OracleCommand binds parameters by position unless BindByName is set, and it
                    ' is not set here. The Add calls must follow the order of the placeholders in
                    ' sqlStr, with ListID last to match the WHERE clause.
                    With commandOracle
                        .Parameters.Clear()
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            ' The time text is parsed with the current culture. A failure throws
                            ' and the Catch skips this set.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated)))
                            sqlStr = sqlStr & "TimeCreated=:TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified)))
                            sqlStr = sqlStr & ",TimeModified=:TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _unitOfMeasureSet.EditSequence))
                            sqlStr = sqlStr & ",EditSequence=:EditSequence"
                        End If
                        ' Unlike the other database paths, an empty Name, UnitOfMeasureType,
                        ' BaseUnitName or BaseUnitAbbreviation is left out of the Oracle UPDATE,
                        ' so the stored value is kept rather than set to NULL.
                        If Not _unitOfMeasureSet.Name = "" Then
                            ' Added only when non-empty. Because of this, the SET list can start
                            ' with any optional field, and the Replace below removes the leading
                            ' comma.
                            .Parameters.Add(New OracleParameter("Name", _unitOfMeasureSet.Name))
                            sqlStr = sqlStr & ",Name=:Name"
                        End If
                        If _unitOfMeasureSet.IsActive <> "" Then
                            ' Oracle receives IsActive as the raw string, not as a Boolean as in
                            ' the other paths.
                            .Parameters.Add(New OracleParameter("IsActive", _unitOfMeasureSet.IsActive))
                            sqlStr = sqlStr & ",IsActive=:IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType))
                            sqlStr = sqlStr & ",UnitOfMeasureType=:UnitOfMeasureType"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitName", _unitOfMeasureSet.BaseUnitName))
                            sqlStr = sqlStr & ",BaseUnitName=:BaseUnitName"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation))
                            sqlStr = sqlStr & ",BaseUnitAbbreviation=:BaseUnitAbbreviation"
                        End If
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _unitOfMeasureSet.UserData))
                            sqlStr = sqlStr & ",UserData=:UserData"
                        End If
                        ' Example: with TimeCreated empty and EditSequence present, "UPDATE
                        ' unitofmeasureset Set ,EditSequence=:EditSequence" becomes "UPDATE
                        ' unitofmeasureset Set EditSequence=:EditSequence".
                        sqlStr = sqlStr.Replace("UPDATE unitofmeasureset Set ,", "UPDATE unitofmeasureset Set ")
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _unitOfMeasureSet.ListID))
                            sqlStr = sqlStr & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    ' The affected-row count is not read. One UPDATE run counts as one updated
                    ' row.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    sqlStrColumns = ""
                    sqlStrData = ""
                    sqlStr = "INSERT INTO unitofmeasureset ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' The INSERT uses colon placeholders. Each parameter is added together
                        ' with its placeholder, so the positional binding lines up.
                        If _unitOfMeasureSet.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _unitOfMeasureSet.ListID))
                            sqlStrColumns = sqlStrColumns & "ListID"
                            sqlStrData = sqlStrData & ":ListID"
                        End If
                        If _unitOfMeasureSet.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_unitOfMeasureSet.TimeCreated)))
                            sqlStrColumns = sqlStrColumns & ",TimeCreated"
                            sqlStrData = sqlStrData & ",:TimeCreated"
                        End If
                        If _unitOfMeasureSet.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_unitOfMeasureSet.TimeModified)))
                            sqlStrColumns = sqlStrColumns & ",TimeModified"
                            sqlStrData = sqlStrData & ",:TimeModified"
                        End If
                        If _unitOfMeasureSet.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _unitOfMeasureSet.EditSequence))
                            sqlStrColumns = sqlStrColumns & ",EditSequence"
                            sqlStrData = sqlStrData & ",:EditSequence"
                        End If
                        If Not _unitOfMeasureSet.Name = "" Then
                            .Parameters.Add(New OracleParameter("Name", _unitOfMeasureSet.Name))
                            sqlStrColumns = sqlStrColumns & ",Name"
                            sqlStrData = sqlStrData & ",:Name"
                        End If
                        If _unitOfMeasureSet.IsActive <> "" Then
                            ' In the INSERT too, IsActive goes in as the raw string.
                            .Parameters.Add(New OracleParameter("IsActive", _unitOfMeasureSet.IsActive))
                            sqlStrColumns = sqlStrColumns & ",IsActive"
                            sqlStrData = sqlStrData & ",:IsActive"
                        End If
                        If Not _unitOfMeasureSet.UnitOfMeasureType = "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasureType", _unitOfMeasureSet.UnitOfMeasureType))
                            sqlStrColumns = sqlStrColumns & ",UnitOfMeasureType"
                            sqlStrData = sqlStrData & ",:UnitOfMeasureType"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitName = "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitName", _unitOfMeasureSet.BaseUnitName))
                            sqlStrColumns = sqlStrColumns & ",BaseUnitName"
                            sqlStrData = sqlStrData & ",:BaseUnitName"
                        End If
                        If Not _unitOfMeasureSet.BaseUnitAbbreviation = "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitAbbreviation", _unitOfMeasureSet.BaseUnitAbbreviation))
                            sqlStrColumns = sqlStrColumns & ",BaseUnitAbbreviation"
                            sqlStrData = sqlStrData & ",:BaseUnitAbbreviation"
                        End If
                        If _unitOfMeasureSet.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _unitOfMeasureSet.UserData))
                            sqlStrColumns = sqlStrColumns & ",UserData"
                            sqlStrData = sqlStrData & ",:UserData"
                        End If
                        ' Example: ListID and Name only give "INSERT INTO unitofmeasureset (
                        ' ListID,Name ) VALUES ( :ListID,:Name )".
                        sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStr
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' The same progress pair as the other writers.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                childCountRelatedUnitRet = childCountRelatedUnitRet + _unitOfMeasureSet.relatedUnitRetList.Count
                childCountDefaultUnitRet = childCountDefaultUnitRet + _unitOfMeasureSet.defaultUnitRetList.Count
            Catch ex As Exception
                ' The log includes this set's ListID and statement text.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
        ' The child pass runs after all parents, default units first.
        If gSupportSubTablesPopulate Then
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old default-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("defaultunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("DefaultUnit")
                        RaiseEvent StatusEvent("Sending to database: DefaultUnit")
                        Dim childRecordCount As Long = 0
                        For Each _DefaultUnitRet In _unitOfMeasureSet.defaultUnitRetList
                            childRecordCount = childRecordCount + 1
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountDefaultUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO defaultunitret ( "
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()

                                If _DefaultUnitRet.UnitUsedFor <> "" Then
                                    ' Parameters and placeholders are added in the same step, so
                                    ' their order matches for Oracle's positional binding.
                                    .Parameters.Add(New OracleParameter("UnitUsedFor", _DefaultUnitRet.UnitUsedFor))
                                    sqlStrColumns = sqlStrColumns & "UnitUsedFor"
                                    sqlStrData = sqlStrData & ":UnitUsedFor"
                                End If
                                If _DefaultUnitRet.Unit <> "" Then
                                    .Parameters.Add(New OracleParameter("Unit", _DefaultUnitRet.Unit))
                                    sqlStrColumns = sqlStrColumns & ",Unit"
                                    sqlStrData = sqlStrData & ",:Unit"
                                End If
                                If _DefaultUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", _DefaultUnitRet.PARENT_IDKEY))
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",:PARENT_IDKEY"
                                End If
                                If _DefaultUnitRet.SeqNum <> -1 Then
                                    ' SeqNum is sent as text, as in the other paths.
                                    .Parameters.Add(New OracleParameter("SeqNum", _DefaultUnitRet.SeqNum.ToString()))
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",:SeqNum"
                                End If
                                ' Example with all four fields: "INSERT INTO defaultunitret (
                                ' UnitUsedFor,Unit,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :UnitUsedFor,:Unit,:PARENT_IDKEY,:SeqNum )".
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                If _unitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Old related-unit rows are removed by ListID before the new ones.
                        DeleteChildRecordFromDB("relatedunitret", _unitOfMeasureSet.ListID)
                        RaiseEvent ChildTableEvent("RelatedUnit")
                        RaiseEvent StatusEvent("Sending to database: RelatedUnit")
                        Dim childRecordCount As Long = 0
                        For Each _RelatedUnitRet In _unitOfMeasureSet.relatedUnitRetList
                            childRecordCount = childRecordCount + 1
                            RaiseEvent ChildRecordEvent(childRecordCount, childCountRelatedUnitRet)
                            sqlStrColumns = ""
                            sqlStrData = ""
                            sqlStr = "INSERT INTO relatedunitret ( "
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()

                                If _RelatedUnitRet.Name <> "" Then
                                    .Parameters.Add(New OracleParameter("Name", _RelatedUnitRet.Name))
                                    sqlStrColumns = sqlStrColumns & "Name"
                                    sqlStrData = sqlStrData & ":Name"
                                End If
                                If _RelatedUnitRet.Abbreviation <> "" Then
                                    .Parameters.Add(New OracleParameter("Abbreviation", _RelatedUnitRet.Abbreviation))
                                    sqlStrColumns = sqlStrColumns & ",Abbreviation"
                                    sqlStrData = sqlStrData & ",:Abbreviation"
                                End If
                                If _RelatedUnitRet.ConversionRatio <> "" Then
                                    ' Parsed with the current culture. A failure ends this set's
                                    ' related units after its old rows were deleted.
                                    .Parameters.Add(New OracleParameter("ConversionRatio", Convert.ToDecimal(_RelatedUnitRet.ConversionRatio)))
                                    sqlStrColumns = sqlStrColumns & ",ConversionRatio"
                                    sqlStrData = sqlStrData & ",:ConversionRatio"
                                End If
                                If _RelatedUnitRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", _RelatedUnitRet.PARENT_IDKEY))
                                    sqlStrColumns = sqlStrColumns & ",PARENT_IDKEY"
                                    sqlStrData = sqlStrData & ",:PARENT_IDKEY"
                                End If
                                If _RelatedUnitRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", _RelatedUnitRet.SeqNum.ToString()))
                                    sqlStrColumns = sqlStrColumns & ",SeqNum"
                                    sqlStrData = sqlStrData & ",:SeqNum"
                                End If
                                ' Same column order as the other related-unit inserts, with colon
                                ' placeholders.
                                sqlStr = sqlStr & sqlStrColumns & " ) VALUES ( " & sqlStrData & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs and moves on to the next set.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _unitOfMeasureSet.ListID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
#End Region

#Region "Walk"
    ''' <summary>
    ''' Parses a QuickBooks response into UnitOfMeasureSet objects appended to the given list. A
    ''' parse error is logged and reported, and the list keeps what was added before it.
    ''' </summary>
    Private Sub WalkUnitOfMeasureSetQueryRs(ByVal _unitOfMeasureSetList As List(Of UnitOfMeasureSet), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            ' LoadXml throws on malformed text. The Catch logs it, and the list keeps what it held
            ' before.
            Dim xmlDoc As New XmlDocument
            ' An explicit response string takes precedence over gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                ' With no explicit response, the walk parses gResponse, which Populate and
                ' RefreshFromQB rely on.
                xmlDoc.LoadXml(gResponse)
            End If

            Dim nodeList As XmlNodeList
            ' An add response wraps the returned set in UnitOfMeasureSetAddRs instead of
            ' UnitOfMeasureSetQueryRs.
            If _AddRs Then
                nodeList = xmlDoc.GetElementsByTagName("UnitOfMeasureSetAddRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("UnitOfMeasureSetQueryRs")
            End If

            ' With no matching Rs element, nothing is added and nothing is logged.
            If nodeList.Count > 0 Then
                ' The first Rs element is kept in gResponseNode.
                gResponseNode = nodeList.Item(0)
                ' gStatusCode must hold an integer. Non-numeric text throws, and the Catch below
                ' logs it without adding any set. A negative code adds nothing.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'Step down one level to get all child nodes of QueryRs
                    Dim objectNode As XmlNodeList = gResponseNode.SelectNodes("//UnitOfMeasureSetRet")
                    For c = 0 To objectNode.Count - 1 Step 1
                        Dim objectNodeItem As XmlNode = objectNode.Item(c) 'Step into UnitOfMeasureSetRet level
                        ' Each node is handled in its own Try inside WalkUnitOfMeasureSetRet, so
                        ' one bad node does not stop the others.
                        WalkUnitOfMeasureSetRet(objectNodeItem, _unitOfMeasureSetList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing UnitOfMeasureSet Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkUnitOfMeasureSetQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one set and its child units from a UnitOfMeasureSetRet node and appends it to the
    ''' list. Elements absent from the node leave their fields at the object's defaults. IsActive
    ''' and UserData are not read here. An exception leaves this set out of the list, while the
    ''' caller still walks the remaining nodes.
    ''' </summary>
    Private Sub WalkUnitOfMeasureSetRet(ByVal UnitOfMeasureSetRet As XmlNode, ByVal _unitOfMeasureSetList As List(Of UnitOfMeasureSet))
        Try
            ' A Nothing node adds nothing to the list.
            If UnitOfMeasureSetRet Is Nothing Then
                Exit Sub
            End If
            Dim _unitOfMeasureSet As New UnitOfMeasureSet
            ' These two placeholders are replaced by a new object for each child node below.
            Dim _defaultUnitRet As New DefaultUnitRet
            Dim _relatedUnitRet As New RelatedUnitRet


            With _unitOfMeasureSet

                ' ListID is read before the child units because each child copies it into
                ' PARENT_IDKEY.
                If Not UnitOfMeasureSetRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = UnitOfMeasureSetRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' Times pass through DateTimeFromQBToDB before they are stored. The writers
                    ' later parse the result with Convert.ToDateTime.
                    .TimeCreated = DateTimeFromQBToDB(UnitOfMeasureSetRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(UnitOfMeasureSetRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    ' EditSequence stays text and is written as text.
                    .EditSequence = UnitOfMeasureSetRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = UnitOfMeasureSetRet.SelectSingleNode("./Name").InnerText
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./UnitOfMeasureType") Is Nothing Then
                    .UnitOfMeasureType = UnitOfMeasureSetRet.SelectSingleNode("./UnitOfMeasureType").InnerText
                End If
                ' The nested BaseUnit element is flattened into BaseUnitName and
                ' BaseUnitAbbreviation, the columns the writers use.
                If Not UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Name") Is Nothing Then
                    .BaseUnitName = UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Name").InnerText
                End If
                If Not UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Abbreviation") Is Nothing Then
                    .BaseUnitAbbreviation = UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Abbreviation").InnerText
                End If

                Dim nodeListRelatedUnitRet As XmlNodeList
                ' SelectNodes returns an empty list when there is no RelatedUnit element, so such
                ' a set gets an empty relatedUnitRetList.
                nodeListRelatedUnitRet = UnitOfMeasureSetRet.SelectNodes("./RelatedUnit")

                If Not nodeListRelatedUnitRet Is Nothing Then
                    ' The index runs from 0 to Count - 1. With no RelatedUnit elements the body
                    ' does not run.
                    For i As Integer = 0 To nodeListRelatedUnitRet.Count - 1 Step 1
                        Dim nodelistItem As XmlNode = nodeListRelatedUnitRet.Item(i)
                        ' A new object per node; reusing one would add the same instance to the
                        ' list several times.
                        _relatedUnitRet = New RelatedUnitRet
                        If Not nodelistItem.SelectSingleNode("./Name") Is Nothing Then
                            _relatedUnitRet.Name = nodelistItem.SelectSingleNode("./Name").InnerText
                        End If
                        If Not nodelistItem.SelectSingleNode("./Abbreviation") Is Nothing Then
                            _relatedUnitRet.Abbreviation = nodelistItem.SelectSingleNode("./Abbreviation").InnerText
                        End If
                        If Not nodelistItem.SelectSingleNode("./ConversionRatio") Is Nothing Then
                            ' The ratio stays text here. It is converted to Decimal only when the
                            ' writers insert it.
                            _relatedUnitRet.ConversionRatio = nodelistItem.SelectSingleNode("./ConversionRatio").InnerText
                        End If
                        ' PARENT_IDKEY ties the child row to its set by ListID. SeqNum numbers the
                        ' units from 1 in document order.
                        _relatedUnitRet.PARENT_IDKEY = _unitOfMeasureSet.ListID
                        _relatedUnitRet.SeqNum = i + 1
                        ' Added to this set's own list, which the writers' child pass reads.
                        .relatedUnitRetList.Add(_relatedUnitRet)
                    Next
                End If

                Dim nodeListDefaultUnitRet As XmlNodeList
                ' DefaultUnit elements are read the same way, taking UnitUsedFor and Unit.
                nodeListDefaultUnitRet = UnitOfMeasureSetRet.SelectNodes("./DefaultUnit")

                If Not nodeListDefaultUnitRet Is Nothing Then
                    For i As Integer = 0 To nodeListDefaultUnitRet.Count - 1 Step 1
                        Dim nodelistItem As XmlNode = nodeListDefaultUnitRet.Item(i)
                        _defaultUnitRet = New DefaultUnitRet
                        If Not nodelistItem.SelectSingleNode("./UnitUsedFor") Is Nothing Then
                            _defaultUnitRet.UnitUsedFor = nodelistItem.SelectSingleNode("./UnitUsedFor").InnerText
                        End If
                        If Not nodelistItem.SelectSingleNode("./Unit") Is Nothing Then
                            _defaultUnitRet.Unit = nodelistItem.SelectSingleNode("./Unit").InnerText
                        End If
                        ' Same linkage and numbering as the related units above.
                        _defaultUnitRet.PARENT_IDKEY = _unitOfMeasureSet.ListID
                        _defaultUnitRet.SeqNum = i + 1
                        .defaultUnitRetList.Add(_defaultUnitRet)
                    Next
                End If

            End With
            _unitOfMeasureSetList.Add(_unitOfMeasureSet)

        Catch ex As Exception
            ' Logs only ex.Message, without the table name, and records NewError under this
            ' method's name.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkUnitOfMeasureSetRet", ex.Message, "")
        End Try
    End Sub
#End Region

End Class
