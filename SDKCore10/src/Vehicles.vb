Imports System.Xml
Imports SDKDB10
Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client


Public Class Vehicles
    ' Fields
    Public vehicleList As List(Of Vehicle) = New List(Of Vehicle)
    ''' <summary>
    ''' Rows read from the database by UpdateQB, in the order refresh, update, add, delete; each
    ''' row's Operation value picks the helper that handles it.
    ''' </summary>
    Public vehicleListToUpd As List(Of Vehicle) = New List(Of Vehicle)

    ''' <summary>
    ''' Name used for QuickBooks requests, NewError records and trace saves. TableNameDB goes to the
    ''' database helpers, but the SQL text in the populate methods spells the table as vehicle
    ''' directly, so changing TableNameDB alone does not change those statements.
    ''' </summary>
    Public Const TableNameQB As String = "Vehicle"
    Public Const TableNameDB As String = "vehicle"
    Public Const EnumTableName As qbTableName = qbTableName.Vehicle

    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ' Events
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Raised with (records handled so far, expected total). The populate methods pass gRecordSent
    ''' and gtotalRecord; the delete, add and modify helpers pass their own success counter and the
    ''' total UpdateQB took from gTableList.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time a method sees gCancel set, just before it stops; a Function then returns
    ''' False and a Sub simply exits.
    ''' </summary>
    Public Event CancelEvent()

    ' Methods
    Public Function Populate() As Boolean
        ' Returns True on success and also on the soft outcomes below (a record count of "0", or a
        ' status code other than "0" and "-1"). Returns False on cancellation, an empty reply,
        ' status "-1", a failed database connection or an exception.
        Try
            glog.LogEntry(gInfo, "Populating Vehicle Table.", gMyName)

            RaiseEvent StatusEvent("Populating Vehicle Table.")

            ' Counter and buffer are reset before anything else so nothing from an earlier run is
            ' carried into this one.
            gRecordSent = 0
            vehicleList = New List(Of Vehicle)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Fills gRetCount. The string "0" skips the whole query block and falls through to the
            ' message checks at the end, which both return True.
            Call GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty gResponse means there is nothing to parse; the status message is logged
                ' and the run fails before any database work.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Vehicle: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the status attributes of the reply into the globals tested right below.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Vehicle: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Only status "0" leads to parsing and writing. The order here is trace, walk the
                ' reply into vehicleList, set the totals, prepare the table, open the connection,
                ' and only then write.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)

                    ' No response text is passed, so the walk parses gResponse as a query reply
                    ' and appends every VehicleRet to vehicleList.
                    Call WalkVehicleQueryRs(vehicleList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is taken after the walk, so it is the number of records actually
                    ' parsed. gRecordSent is zeroed again right before writing so RecordEvent
                    ' counts up from 1 to this total.
                    gtotalRecord = vehicleList.Count
                    gRecordSent = 0
                    ' In "del" mode, when gTableHasRecords is False, the table is either recreated
                    ' (gCreateTablesFromScratch on) or emptied through DeleteRecordFromDB before
                    ' rows are written. In any other mode existing rows stay and the upsert logic
                    ' decides per record.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If

                    ' The connection is opened only after the QuickBooks work is done; if it
                    ' fails, CancelEvent is raised and False returned even though records were
                    ' already parsed.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Vehicle Table. NO database connection.", gMyName)

                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'call after trace and walk
                    SendResponseToDatabase()

                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was neither "0" nor "-1". An exact
            ' match on this QuickBooks message is treated as an empty or unsupported table and
            ' still counts as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Vehicle is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If

            ' Any other message is only logged as a warning; the method still returns True.
            glog.LogEntry(gWarning, "Could not populate Vehicle Table. " & gStatusMessage, gMyName)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Vehicle  Table. " & ex.Message, gMyName)
            ' An exception anywhere above is logged, recorded through NewError and turned into
            ' False; nothing is rethrown.
            Call NewError(TableNameQB, "Error Populating Vehicle  Table. ", ex.Message)

            Return False
        End Try
    End Function

    Public Function RefreshFromQB() As Boolean
        ' Follows the Populate pattern with three differences: deleted records are handled first,
        ' no connection is opened here, so the write goes through whichever oConn* object is
        ' current, and only status "0" returns True. Every other outcome, including nothing
        ' changed since the last run, returns False.
        Try
            glog.LogEntry(gInfo, "Refreshing Vehicle Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Vehicle Table.")
            gRecordSent = 0
            vehicleList = New List(Of Vehicle)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the refresh query so records deleted in QuickBooks are dealt with first.
            ' Its own Catch swallows any exception, so a failure there does not stop the refresh.
            Call HandlesDeletedListFromQB()

            ' Refresh request rather than the full query Populate sends; its reply replaces
            ' gResponse.
            Call SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Vehicle: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Status "0": the reply's VehicleRet records go through the same walk and upsert path
            ' as in Populate.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                Call WalkVehicleQueryRs(vehicleList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = vehicleList.Count
                gRecordSent = 0
                'call after trace and walk
                SendResponseToDatabase()

                Return True
            End If

            ' Both checks compare exact strings, the first against the plain QuickBooks text and
            ' the second against a version prefixed with the table name. Either is logged as
            ' information only, and the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Vehicle table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = "Vehicle table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing Vehicle table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Vehicle table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted Vehicle list records and fills gListDeletedRetList through
    ''' WalkListDeletedRetQueryRs. Then, under two independent settings, it deletes the matching
    ''' database rows, sends the deleted records to the database, does both, or does neither.
    ''' Nothing happens unless the deleted-list status code is "0".
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Dim _success As Boolean

        Try
            Call SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            Call GetAttributesListDeleted()

            ' This gStatusCode comes from GetAttributesListDeleted on the deleted-list reply, not
            ' from any earlier query.
            If gStatusCode = "0" Then
                Call WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' _success is set to True once, before the loop, and handed to
                    ' DeleteListRecordFromDB with each ListID; a record is logged under the
                    ' ListDeleted source only when _success is True after that call.
                    _success = True
                    For Each _record In gListDeletedRetList
                        Call DeleteListRecordFromDB(TableNameDB, _record.ListID, _success)

                        If _success Then glog.LogEntry(gInfo, _record.PrintData, "ListDeleted")
                    Next
                End If

                ' Independent of the delete option above, so with both settings on the rows are
                ' deleted and the deleted records are also sent.
                If gSendDeletedRecordsToDatabase Then
                    For Each _record In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_record)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Vehicle table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    Public Function UpdateQB() As Boolean
        ' Collects database rows marked for refresh, update, add and delete, then handles them one
        ' at a time against QuickBooks. Returns True once every row has been tried, even if some
        ' failed; False on cancellation or on an exception outside the per-row handler.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Vehicle table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Vehicle table.")

            gRecordSent = 0
            ' requestID starts at 1 and goes up by one per row, whatever the operation and whether
            ' it succeeded; only AddRecords and ModRecords use it. For rows refresh, add, update
            ' in that order, the add request gets 2 and the update gets 3.
            Dim requestID = 1

            ' Rebuilt for each run and filled by the helpers with one (ListID, XML) pair per
            ' attempted delete, add or modify; refreshes add nothing to them.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            vehicleListToUpd = New List(Of Vehicle)

            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim tempVehicle As Vehicle

            ' The four readers are drained in this order, so rows are handled as all refreshes,
            ' then updates, then adds, then deletes. A reader that comes back as Nothing is
            ' skipped. dataReaderObject is reused, so each reader is closed before the next one is
            ' fetched.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    tempVehicle = New Vehicle
                    tempVehicle.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(tempVehicle)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    tempVehicle = New Vehicle
                    tempVehicle.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(tempVehicle)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    tempVehicle = New Vehicle
                    tempVehicle.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(tempVehicle)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read()
                    tempVehicle = New Vehicle
                    tempVehicle.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(tempVehicle)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected totals reported with RecordEvent come from the gTableList entry for
            ' gCurrentTableNameDB, not from TableNameDB; each helper reports its success counter
            ' against its total.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each tempVehicle In vehicleListToUpd
                Try
                    ' The helpers read the current row through these globals: gIDKEYUpdating names
                    ' the record in requests and NewError calls, and gUserData is copied onto the
                    ' record written back to the database.
                    gIDKEYUpdating = tempVehicle.ListID
                    gUserData = tempVehicle.UserData
                    'Call the different fuctions according to the record operation
                    If tempVehicle.Operation = "delete" Then Call DeleteRecords(tempVehicle)

                    If tempVehicle.Operation = "add" Then Call AddRecords(tempVehicle, requestID)

                    If tempVehicle.Operation = "update" Then Call ModRecords(tempVehicle, requestID)

                    If tempVehicle.Operation = "refresh" Then Call RefreshRecords(tempVehicle)

                    requestID = requestID + 1

                Catch ex As Exception
                    ' An exception in one row is logged and recorded with its ListID and the loop
                    ' moves on; Continue For skips the cancel check below for that row.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Vehicle table. ListID:" & tempVehicle.ListID & ". " & ex.Message, gMyName)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Runs once, after every row has been tried; a cancellation returns before reaching
            ' it.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes the reader if reading the database is what failed.
            If Not dataReaderObject Is Nothing Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Vehicle table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches one record from QuickBooks by gIDKEYUpdating and overwrites the matching database
    ''' row with it. UpdateQB must have set gIDKEYUpdating and gUserData for this row beforehand;
    ''' _tempVehicle is used only in the error log.
    ''' </summary>
    Private Sub RefreshRecords(_tempVehicle As Vehicle)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            '9) Send requests to QB
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)

            '10) Get Status Code Verbose, Status Message vervose, Status Severity from update request
            GetAttributes(TableNameQB)

            '11) If no errors returned
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                'Make a list of all the record (e.g. name, id)
                vehicleList = New List(Of Vehicle)
                'call after trace
                'save data from Qb to the list from above
                WalkVehicleQueryRs(vehicleList, gResponse)

                'Attach the userdata to the record for the Database
                vehicleList.First.UserData = gUserData

                ' Writes only the one record parsed from the reply, since vehicleList was just
                ' replaced. If the reply held no VehicleRet, vehicleList.First above throws and
                ' the Catch records the error, so nothing is written.
                SendResponseToDatabase()

                'update database with the result of the operation 
                gOperationResult = "Refreshed"
                ' Sets the operation field to "Refreshed" under the ListID returned by QuickBooks,
                ' not the one read from the database row.
                SetOperationFieldListID(TableNameDB, vehicleList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' This message gets a warning, and then, like every other failure here, an error
                ' log entry and a NewError record too.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Vehicle is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                'This is an error send xml document as error 
                glog.LogEntry(gError, "Error Refreshing database Vehicle Table. " & gStatusMessage, gMyName)
                Call NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName)
            Call NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one list record in QuickBooks by ListID and, when gRefreshDatabase is set, the
    ''' database row too. In trial mode it only logs a warning and returns, raising no event and
    ''' logging no request or response.
    ''' </summary>
    Private Sub DeleteRecords(_tempVehicle As Vehicle)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Sends the delete; gStatusCode is tested right after, and the request and response
            ' XML are logged whatever the outcome.
            Call DeleteListRecordFromQB(_tempVehicle.ListID, TableNameQB)

            gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))

            ' gResponseQBError is appended to the reply text, so any QuickBooks error text is kept
            ' with the logged response even when gResponse is empty.
            gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))

            ' Only status "0" counts as deleted: gRecordDeleted goes up by one and RecordEvent
            ' reports it against gRecordDeleteCount, so the third success out of five gives (3,
            ' 5).
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                'Event Raised after it's deleted on QB and before it's deleted fromthe db
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVehicle.ListID, gMyName)

                ' With gRefreshDatabase off, the database row stays as it is and only a warning is
                ' logged.
                If gRefreshDatabase Then
                    Call DeleteListRecordFromDB(TableNameDB, _tempVehicle.ListID)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVehicle.ListID, gMyName)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                Call NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Vehicle. Record: " & _tempVehicle.ListID & ". " & gStatusMessage, gMyName)

                ' On failure the row is marked "Error" only when gSetOperationFieldToResult is
                ' set; otherwise its operation field is left as it was.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName)
            Call NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one database row to QuickBooks: the row is validated, an XML request is built in
    ''' gXmlBuilder as header, body and footer under _requestID, sent, and its reply checked. On
    ''' success the record QuickBooks returns can be written back. Every outcome except cancellation
    ''' and an exception leaves a request/response pair in gRequestXmlList and gResponseXmlList.
    ''' </summary>
    Private Sub AddRecords(_tempVehicle As Vehicle, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Local result holder: empty means the check or build passed, any other text is the
            ' error message to report.
            Dim gErrorInParse As String = ""

            ' Validation runs before any XML is built; a non-empty result sends control to the
            ' else branch at the end and no request is sent.
            gErrorInParse = _tempVehicle.CheckBeforeSend_AddRq()

            If gErrorInParse = "" Then
                'header. Add one by one
                Call BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends this record after the header is built. No footer is added, no
                ' request is sent or counted, and the row is marked as a failed add.
                gErrorInParse = _tempVehicle.BuildXml_AddRq
                If gErrorInParse <> "" Then
                    gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gErrorInParse))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                'footer
                Call BuildXmlTableFooterAddRq(TableNameQB)

                '8) Send requests to QB
                gResponse = gXmlBuilder.NewSendRequest()

                ' Reads the add reply into gStatusSeverity, gStatusMessage and gResponseQBError.
                ' gOperationResult is set from them here and then overwritten with "Added" or
                ' "Error" on the paths that write the operation field.
                Call GetAttributesFromAddRs(TableNameQB)

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' One pair per request sent, keyed by the database row's ListID, with
                ' gResponseQBError appended to the reply text.
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))

                '12) If no errors returned
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Counts only the requests that QuickBooks accepted.
                    gRecordAdded = gRecordAdded + 1
                    ' The success test just above accepts any severity except "Error" as long as
                    ' the reply is not empty. RecordEvent then reports (successful adds so far,
                    ' gRecordAddCount).
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'if put it to database
                    If gRefreshDatabase Then
                        'Delete the record added to database from the delete table
                        Call DeleteListRecordFromDB(TableNameDB, _tempVehicle.ListID)

                        ' The database row stored under its own ListID has just been removed; the
                        ' record QuickBooks returned is parsed from the VehicleAddRs (third
                        ' argument True), given the row's UserData and inserted through
                        ' SendResponseToDatabase.
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Make a list of all the record (e.g. name, id)
                        vehicleList = New List(Of Vehicle)
                        'call after trace
                        'save data from Qb to the list from above
                        WalkVehicleQueryRs(vehicleList, gResponse, True)

                        'Attach the userdata to the record for the Database
                        vehicleList.First.UserData = gUserData

                        ' If the reply holds no VehicleRet, vehicleList.First above throws and the
                        ' Catch records the error before anything is written.
                        SendResponseToDatabase()

                        gOperationResult = "Added"
                        ' The operation field is set under the ListID from QuickBooks' reply,
                        ' which is the key of the row just written.
                        SetOperationFieldListID(TableNameDB, vehicleList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row stays as it was and is marked "Added"
                        ' only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                        End If
                    End If
                Else
                    ' A rejected add always marks the row "Error", while the validation failure
                    ' below does so only when gSetOperationFieldToResult is set.
                    Call NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Vehicle. " & gStatusMessage, gMyName)

                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failed and nothing was sent. The logged pair holds whatever request
                ' text gXmlBuilder currently has and the validation message in place of a reply.
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gErrorInParse))

                glog.LogEntry(gError, "Vehicle table. ListID: " & _tempVehicle.ListID & ". Error . " & gErrorInParse, gMyName)

                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                End If

                Call NewError(TableNameQB, "AddRecords", gErrorInParse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName)
            Call NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies one QuickBooks record from a database row, with the same validation, logging and
    ''' write-back as AddRecords, plus a loop that resends the request while the reply's status code
    ''' is 3200.
    ''' </summary>
    Private Sub ModRecords(_tempVehicle As Vehicle, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim gErrorInParse As String = ""

            gErrorInParse = _tempVehicle.CheckBeforeSend_ModRq()
            If gErrorInParse = "" Then
                'header. Add one by one
                Do
                    ' Each pass rebuilds the whole request under the same _requestID, so a resend
                    ' carries the EditSequence taken from the previous reply.
                    Call BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                    ' error) ends this record, and the row is marked as a failed modify.
                    gErrorInParse = _tempVehicle.BuildXml_ModRq
                    If gErrorInParse <> "" Then
                        gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gErrorInParse))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If

                    'footer
                    Call BuildXmlTableFooterModRq(TableNameQB)

                    '8) Send requests to QB
                    gResponse = gXmlBuilder.NewSendRequest()

                    Call GetAttributesFromModRs(TableNameQB)

                    ' On 3200 the VehicleModRs in the reply is walked into a throwaway list and
                    ' its EditSequence replaces the row's, then the loop sends again. The loop
                    ' ends only on another status code, a build failure or an exception; if that
                    ' reply has no VehicleRet, First throws and the Catch ends this record.
                    If gStatusCode = "3200" Then
                        Dim dummyVehicleList = New List(Of Vehicle)
                        WalkVehicleQueryRs(dummyVehicleList, gResponse, False, True)

                        _tempVehicle.EditSequence = dummyVehicleList.First.EditSequence
                    End If

                Loop While gStatusCode = "3200"

                ' Taken from the last reply after the loop; overwritten with "Updated" or "Error"
                ' on the paths that write the operation field.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Only the final request and reply are logged; passes that came back with 3200
                ' leave no pair.
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))

                '12) If no errors returned
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Counts only the requests that QuickBooks accepted.
                    gRecordUpdated = gRecordUpdated + 1
                    ' Counted as updated on any severity except "Error" with a non-empty reply,
                    ' reported as (updates so far, gRecordUpdateCount). gOperationResult becomes
                    ' "Updated" before the branches that write it.
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    'update database with the result of the operation 
                    gOperationResult = "Updated"
                    'if put it to database
                    If gRefreshDatabase Then
                        'Make a list of all the record (e.g. name, id)
                        vehicleList = New List(Of Vehicle)
                        'save data from Qb to the list from above
                        WalkVehicleQueryRs(vehicleList, gResponse, False, True)

                        'Attach the userdata to the record for the Database
                        vehicleList.First.UserData = gUserData

                        ' Writes the record from the VehicleModRs reply, with the row's UserData
                        ' attached, and then sets the operation field under that record's ListID.
                        SendResponseToDatabase()
                        'update database with the result of the operation 
                        SetOperationFieldListID(TableNameDB, vehicleList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                        End If
                    End If
                Else
                    ' A rejected modify always marks the row "Error"; a validation failure in the
                    ' else branch does so only when gSetOperationFieldToResult is set.
                    Call NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Vehicle. " & gStatusMessage, gMyName)

                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed before any request was built, so nothing is sent to QuickBooks
                ' for this row.
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(New Tuple(Of String, String)(_tempVehicle.ListID, gErrorInParse))

                glog.LogEntry(gError, "Vehicle table. ListID: " & _tempVehicle.ListID & ". Error . " & gErrorInParse, gMyName)

                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                End If

                Call NewError(TableNameQB, "ModRecords", gErrorInParse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName)
            Call NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes vehicleList with the provider that matches gDatabaseSchema.DbType; any other type
    ''' writes nothing. An exception escaping a provider method is only logged here, not passed to
    ''' NewError, and the caller is not told.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    ' Azure shares the SQL Server path and its connection oConnSQL.
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Vehicle Response to database. " & ex.Message, gMyName)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each record in vehicleList into the Access table over oConnAccess: an existence
    ''' check on ListID picks UPDATE or INSERT, and both statements are built only from non-empty
    ''' fields. A failure on one record is logged with its SQL text and the loop moves on; a
    ''' cancellation stops the loop.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sql As String = ""
        Dim sqlInsertSegment As String = ""
        Dim sqlValuesSegment As String = ""

        Dim sqlUpdate As String = ""

        ' Declared once for the whole loop and changed only inside the existence check. None of
        ' the three flags guarding that check is set in this method, so either every record is
        ' checked or count stays 0 and every record is inserted.
        Dim count As Object = 0

        For Each myVehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counts every record attempted, including ones whose write then fails, so
                ' RecordEvent shows position in the list rather than successes.
                gRecordSent = gRecordSent + 1
                sqlUpdate = ""

                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs when UserData is supported, when gAppendData is empty,
                ' or when the table already has rows. If ListID is Nothing, the If operator passes
                ' an empty string instead.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sql = "SELECT COUNT(*) FROM vehicle" & " WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(myVehicle.ListID, ""))
                    count = commandAccess.ExecuteScalar()
                End If

                ' count is an Object holding the provider's scalar, so this comparison is
                ' late-bound.
                If count > 0 Then 'Update
                    sqlUpdate = "UPDATE vehicle" & " Set "
                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        ' Each present field appends "name=@param". Only TimeCreated has no
                        ' leading comma, and the Replace below removes the comma left when
                        ' TimeCreated is missing. Empty fields are left out and keep their stored
                        ' values.
                        If myVehicle.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse; the record then
                            ' drops into the Catch and is not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlUpdate = sqlUpdate & "TimeCreated=@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlUpdate = sqlUpdate & ",TimeModified=@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlUpdate = sqlUpdate & ",EditSequence=@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlUpdate = sqlUpdate & ",Name=@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" and "false" in any case; any other
                            ' text throws and the record is not written.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlUpdate = sqlUpdate & ",IsActive=@IsActive"
                        End If

                        ' Desc is always written: an empty Desc stores DBNull and clears the
                        ' stored description, unlike the other fields, which are skipped when
                        ' empty.
                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", myVehicle.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", Convert.DBNull)
                        End If

                        ' Desc is bracketed because DESC is an SQL keyword. Since this SET item is
                        ' always present, the SET list is never empty.
                        sqlUpdate = sqlUpdate & ",[Desc]=@FooDesc"

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlUpdate = sqlUpdate & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty and TimeModified set, the text starts
                        ' "UPDATE vehicle Set ,TimeModified=@TimeModified", which this becomes
                        ' "UPDATE vehicle Set TimeModified=@TimeModified". It needs the exact
                        ' spelling "UPDATE vehicle Set " built above.
                        sqlUpdate = sqlUpdate.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        ' ListID is added last, after the SET parameters, matching where its
                        ' placeholder sits in the text. OleDb binds parameters to Access by
                        ' position rather than name, so the AddWithValue order must follow the
                        ' placeholder order.
                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlUpdate = sqlUpdate & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    ' gRowsUpdated counts statements run, not rows affected; the return value of
                    ' ExecuteNonQuery is not read.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else 'Insert
                    sqlInsertSegment = ""
                    sqlValuesSegment = ""
                    sqlUpdate = "INSERT INTO vehicle ( "

                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        ' Example: with only ListID and Name present, the text is "INSERT INTO
                        ' vehicle ( ListID,Name ) VALUES ( @ListID,@Name )". Columns and
                        ' parameters are appended in the same order, which positional binding
                        ' relies on.
                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlInsertSegment = sqlInsertSegment & "ListID"
                            sqlValuesSegment = sqlValuesSegment & "@ListID"
                        End If

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlInsertSegment = sqlInsertSegment & ",TimeCreated"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlInsertSegment = sqlInsertSegment & ",TimeModified"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlInsertSegment = sqlInsertSegment & ",EditSequence"
                            sqlValuesSegment = sqlValuesSegment & ",@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlInsertSegment = sqlInsertSegment & ",Name"
                            sqlValuesSegment = sqlValuesSegment & ",@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlInsertSegment = sqlInsertSegment & ",IsActive"
                            sqlValuesSegment = sqlValuesSegment & ",@IsActive"
                        End If

                        ' Unlike the UPDATE, an empty Desc is left out of the INSERT, so the
                        ' column gets whatever default the table gives it.
                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", myVehicle.Desc)
                            sqlInsertSegment = sqlInsertSegment & ",[Desc]"
                            sqlValuesSegment = sqlValuesSegment & ",@FooDesc"
                        End If

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlInsertSegment = sqlInsertSegment & ",UserData"
                            sqlValuesSegment = sqlValuesSegment & ",@UserData"
                        End If

                        sqlUpdate = sqlUpdate & sqlInsertSegment & " ) " & "VALUES ( " & sqlValuesSegment & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The logged statement text is empty when the failure happened during the
                ' existence check, since sqlUpdate is reset at the top of each pass.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & myVehicle.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName)
                Call NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert logic as AccessPopulate through SqlClient and oConnSQL. SqlClient binds @
    ''' parameters by name, so parameter order matters less here, but the statements are built the
    ''' same way.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sql As String = ""
        Dim sqlInsertSegment As String = ""
        Dim sqlValuesSegment As String = ""

        Dim sqlUpdate As String = ""

        Dim count As Object = 0

        For Each myVehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlUpdate = ""

                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same existence-check rule as AccessPopulate; count is shared across records in
                ' the same way.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sql = "SELECT COUNT(*) FROM vehicle" & " WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(myVehicle.ListID, ""))
                    count = commandSQL.ExecuteScalar()
                End If

                If count > 0 Then 'Update
                    sqlUpdate = "UPDATE vehicle" & " Set "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlUpdate = sqlUpdate & "TimeCreated=@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlUpdate = sqlUpdate & ",TimeModified=@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlUpdate = sqlUpdate & ",EditSequence=@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlUpdate = sqlUpdate & ",Name=@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlUpdate = sqlUpdate & ",IsActive=@IsActive"
                        End If

                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", myVehicle.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", Convert.DBNull)
                        End If

                        ' [Desc] is always set, with DBNull when empty, as in AccessPopulate; the
                        ' brackets quote the keyword in SQL Server too.
                        sqlUpdate = sqlUpdate & ",[Desc]=@FooDesc"

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlUpdate = sqlUpdate & ",UserData=@UserData"
                        End If

                        ' Drops the leading comma when TimeCreated is empty, as in AccessPopulate.
                        sqlUpdate = sqlUpdate.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlUpdate = sqlUpdate & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else 'Insert
                    sqlInsertSegment = ""
                    sqlValuesSegment = ""
                    sqlUpdate = "INSERT INTO vehicle ( "

                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlInsertSegment = sqlInsertSegment & "ListID"
                            sqlValuesSegment = sqlValuesSegment & "@ListID"
                        End If

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlInsertSegment = sqlInsertSegment & ",TimeCreated"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlInsertSegment = sqlInsertSegment & ",TimeModified"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlInsertSegment = sqlInsertSegment & ",EditSequence"
                            sqlValuesSegment = sqlValuesSegment & ",@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlInsertSegment = sqlInsertSegment & ",Name"
                            sqlValuesSegment = sqlValuesSegment & ",@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlInsertSegment = sqlInsertSegment & ",IsActive"
                            sqlValuesSegment = sqlValuesSegment & ",@IsActive"
                        End If

                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", myVehicle.Desc)
                            sqlInsertSegment = sqlInsertSegment & ",[Desc]"
                            sqlValuesSegment = sqlValuesSegment & ",@FooDesc"
                        End If

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlInsertSegment = sqlInsertSegment & ",UserData"
                            sqlValuesSegment = sqlValuesSegment & ",@UserData"
                        End If

                        sqlUpdate = sqlUpdate & sqlInsertSegment & " ) " & "VALUES ( " & sqlValuesSegment & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' A failed record is logged with its SQL text and recorded through NewError
                ' without a record key; the next record is tried.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & myVehicle.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName)
                Call NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert logic through MySqlCommand and oConnMySQL, except that the description column is
    ''' named Description instead of [Desc], so the MySQL table needs that column name.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sql As String = ""
        Dim sqlInsertSegment As String = ""
        Dim sqlValuesSegment As String = ""

        Dim sqlUpdate As String = ""

        Dim count As Object = 0

        For Each myVehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlUpdate = ""

                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sql = "SELECT COUNT(*) FROM vehicle" & " WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(myVehicle.ListID, ""))
                    ' MySQL returns COUNT(*) as a 64-bit integer; the late-bound comparison below
                    ' treats it like the other providers' results.
                    count = commandMySQL.ExecuteScalar()
                End If

                If count > 0 Then 'Update
                    sqlUpdate = "UPDATE vehicle" & " Set "
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlUpdate = sqlUpdate & "TimeCreated=@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlUpdate = sqlUpdate & ",TimeModified=@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlUpdate = sqlUpdate & ",EditSequence=@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlUpdate = sqlUpdate & ",Name=@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlUpdate = sqlUpdate & ",IsActive=@IsActive"
                        End If

                        ' As in the other UPDATEs, Description is always set, with DBNull when
                        ' Desc is empty.
                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", myVehicle.Desc)
                        Else
                            .Parameters.AddWithValue("@Description", Convert.DBNull)
                        End If

                        sqlUpdate = sqlUpdate & ",Description=@Description"

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlUpdate = sqlUpdate & ",UserData=@UserData"
                        End If

                        ' Same comma removal as the other providers when TimeCreated is empty.
                        sqlUpdate = sqlUpdate.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlUpdate = sqlUpdate & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else 'Insert
                    sqlInsertSegment = ""
                    sqlValuesSegment = ""
                    sqlUpdate = "INSERT INTO vehicle ( "

                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If myVehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myVehicle.ListID)
                            sqlInsertSegment = sqlInsertSegment & "ListID"
                            sqlValuesSegment = sqlValuesSegment & "@ListID"
                        End If

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated))
                            sqlInsertSegment = sqlInsertSegment & ",TimeCreated"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myVehicle.TimeModified))
                            sqlInsertSegment = sqlInsertSegment & ",TimeModified"
                            sqlValuesSegment = sqlValuesSegment & ",@TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myVehicle.EditSequence)
                            sqlInsertSegment = sqlInsertSegment & ",EditSequence"
                            sqlValuesSegment = sqlValuesSegment & ",@EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myVehicle.Name)
                            sqlInsertSegment = sqlInsertSegment & ",Name"
                            sqlValuesSegment = sqlValuesSegment & ",@Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myVehicle.IsActive))
                            sqlInsertSegment = sqlInsertSegment & ",IsActive"
                            sqlValuesSegment = sqlValuesSegment & ",@IsActive"
                        End If

                        ' An empty Desc leaves the Description column out of the INSERT.
                        If myVehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", myVehicle.Desc)
                            sqlInsertSegment = sqlInsertSegment & ",Description"
                            sqlValuesSegment = sqlValuesSegment & ",@Description"
                        End If

                        If myVehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myVehicle.UserData)
                            sqlInsertSegment = sqlInsertSegment & ",UserData"
                            sqlValuesSegment = sqlValuesSegment & ",@UserData"
                        End If

                        sqlUpdate = sqlUpdate & sqlInsertSegment & " ) " & "VALUES ( " & sqlValuesSegment & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Logs the record's ListID and SQL text, records the error, and lets the loop go
                ' on to the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & myVehicle.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName)
                Call NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Writes vehicleList through oConnOracle using :name placeholders. Its update differs from the
    ''' other providers for IsActive and Description.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sql As String = ""
        Dim sqlInsertSegment As String = ""
        Dim sqlValuesSegment As String = ""

        Dim sqlUpdate As String = ""

        ' Oracle's COUNT(*) reaches .NET as a decimal; like the other providers' results it is
        ' compared late-bound.
        Dim count As Object = 0

        For Each myVehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                sqlUpdate = ""

                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same existence check with a :ListID placeholder; the OracleParameter name is
                ' given without the colon.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sql = "SELECT COUNT(*) FROM vehicle" & " WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sql, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(myVehicle.ListID, "")))
                    count = commandOracle.ExecuteScalar()
                End If

                If count > 0 Then 'Update
                    sqlUpdate = "UPDATE vehicle" & " Set "
                    commandOracle = New OracleCommand

                    With commandOracle
                        ' OracleCommand binds by position unless BindByName is set, and it is not
                        ' set here, so parameters are added in the order their placeholders
                        ' appear; each placeholder is used once, which keeps that order valid for
                        ' both statements.
                        .Parameters.Clear()

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated)))
                            sqlUpdate = sqlUpdate & "TimeCreated=:TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(myVehicle.TimeModified)))
                            sqlUpdate = sqlUpdate & ",TimeModified=:TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", myVehicle.EditSequence))
                            sqlUpdate = sqlUpdate & ",EditSequence=:EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", myVehicle.Name))
                            sqlUpdate = sqlUpdate & ",Name=:Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            ' IsActive goes in as the raw text from QuickBooks, not as a Boolean
                            ' as in the other providers, so the Oracle column receives that
                            ' string.
                            .Parameters.Add(New OracleParameter("IsActive", myVehicle.IsActive))
                            sqlUpdate = sqlUpdate & ",IsActive=:IsActive"
                        End If

                        ' Description is set only when Desc is non-empty, so an empty Desc leaves
                        ' the stored value as it is, while the other providers write NULL.
                        If myVehicle.Desc <> "" Then
                            .Parameters.Add(New OracleParameter("Description", myVehicle.Desc))
                            sqlUpdate = sqlUpdate & ",Description=:Description"
                        End If

                        If myVehicle.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", myVehicle.UserData))
                            sqlUpdate = sqlUpdate & ",UserData=:UserData"
                        End If

                        ' Removes the leading comma left when TimeCreated is missing, as in the
                        ' other providers.
                        sqlUpdate = sqlUpdate.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If myVehicle.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", myVehicle.ListID))
                            sqlUpdate = sqlUpdate & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else 'Insert
                    sqlInsertSegment = ""
                    sqlValuesSegment = ""
                    sqlUpdate = "INSERT INTO vehicle ( "

                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' Example: with only ListID and Name present, the text is "INSERT INTO
                        ' vehicle ( ListID,Name ) VALUES ( :ListID,:Name )".
                        If myVehicle.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", myVehicle.ListID))
                            sqlInsertSegment = sqlInsertSegment & "ListID"
                            sqlValuesSegment = sqlValuesSegment & ":ListID"
                        End If

                        If myVehicle.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(myVehicle.TimeCreated)))
                            sqlInsertSegment = sqlInsertSegment & ",TimeCreated"
                            sqlValuesSegment = sqlValuesSegment & ",:TimeCreated"
                        End If

                        If myVehicle.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(myVehicle.TimeModified)))
                            sqlInsertSegment = sqlInsertSegment & ",TimeModified"
                            sqlValuesSegment = sqlValuesSegment & ",:TimeModified"
                        End If

                        If myVehicle.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", myVehicle.EditSequence))
                            sqlInsertSegment = sqlInsertSegment & ",EditSequence"
                            sqlValuesSegment = sqlValuesSegment & ",:EditSequence"
                        End If

                        If myVehicle.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", myVehicle.Name))
                            sqlInsertSegment = sqlInsertSegment & ",Name"
                            sqlValuesSegment = sqlValuesSegment & ",:Name"
                        End If

                        If myVehicle.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", myVehicle.IsActive))
                            sqlInsertSegment = sqlInsertSegment & ",IsActive"
                            sqlValuesSegment = sqlValuesSegment & ",:IsActive"
                        End If

                        If myVehicle.Desc <> "" Then
                            .Parameters.Add(New OracleParameter("Description", myVehicle.Desc))
                            sqlInsertSegment = sqlInsertSegment & ",Description"
                            sqlValuesSegment = sqlValuesSegment & ",:Description"
                        End If

                        If myVehicle.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", myVehicle.UserData))
                            sqlInsertSegment = sqlInsertSegment & ",UserData"
                            sqlValuesSegment = sqlValuesSegment & ",:UserData"
                        End If

                        sqlUpdate = sqlUpdate & sqlInsertSegment & " ) " & "VALUES ( " & sqlValuesSegment & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdate
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Logs the record's ListID and SQL text, records the error, and goes on to the
                ' next record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & myVehicle.ListID & ". " & sqlUpdate & " " & ex.Message, gMyName)
                Call NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a QuickBooks XML reply into _vehicleList, appending one Vehicle per VehicleRet. A
    ''' non-empty _Response is parsed instead of gResponse. _AddRs picks the VehicleAddRs element
    ''' and wins over _ModRs, which picks VehicleModRs; otherwise VehicleQueryRs is used. Parse
    ''' errors are logged and recorded, leaving the list with whatever was added before the failure.
    ''' </summary>
    Private Sub WalkVehicleQueryRs(_vehicleList As List(Of Vehicle), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            Dim qbXmlDoc As New XmlDocument
            If _Response <> "" Then
                Call qbXmlDoc.LoadXml(_Response)
            Else
                Call qbXmlDoc.LoadXml(gResponse)
            End If

            '10) Parse the response. Check documentation for structure
            Dim qbXMLMsgsRsNodeList As XmlNodeList
            If _AddRs Then
                qbXMLMsgsRsNodeList = qbXmlDoc.GetElementsByTagName("VehicleAddRs")
            ElseIf _ModRs Then
                qbXMLMsgsRsNodeList = qbXmlDoc.GetElementsByTagName("VehicleModRs")
            Else
                qbXMLMsgsRsNodeList = qbXmlDoc.GetElementsByTagName("VehicleQueryRs")
            End If

            ' With no element of the chosen name nothing is added. The first one found is stored
            ' in the global gResponseNode.
            If qbXMLMsgsRsNodeList.Count > 0 Then
                gResponseNode = qbXMLMsgsRsNodeList.Item(0)

                'Do this for every record
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Records are walked only when gStatusCode converts to a number of zero or
                    ' more; a negative code skips them and non-numeric text throws into the Catch.
                    ' The XPath "//VehicleRet" starts at the document root, so it returns every
                    ' VehicleRet in the whole reply, not only those under gResponseNode.
                    Dim vehicleRetList As XmlNodeList = gResponseNode.SelectNodes("//VehicleRet")

                    Dim countVehicleRet As Integer
                    For countVehicleRet = 0 To vehicleRetList.Count - 1
                        'One record
                        Dim vehicleRet As XmlNode = vehicleRetList.Item(countVehicleRet)
                        ' Each record is handed to WalkVehicleRet, which appends it to the same
                        ' list passed in by the caller.
                        Call WalkVehicleRet(vehicleRet, _vehicleList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Vehicle Table." & ex.Message, gMyName)
            Call NewError(TableNameQB, "WalkVehicleQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the child elements of one VehicleRet into a new Vehicle and appends it. Each field is
    ''' set only when its element exists, so a missing element leaves whatever a new Vehicle starts
    ''' with. UserData is never read from the reply; callers attach it afterwards.
    ''' </summary>
    Private Sub WalkVehicleRet(ByVal VehicleRet As XmlNode, _vehicleList As List(Of Vehicle))
        ' Parse the details of one Vehicle Table Return record. Check documentation for structure
        Try
            ' A Nothing node adds nothing to the list.
            If VehicleRet Is Nothing Then
                Exit Sub
            End If

            Dim _vehicle = New Vehicle

            With _vehicle
                'Get the Values from the response (The field of interest would be the fieldname & values that is passed to QB)
                If Not VehicleRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = VehicleRet.SelectSingleNode("./ListID").InnerText
                End If

                If Not VehicleRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' Time values pass through DateTimeFromQBToDB before storage; the populate
                    ' methods later turn these strings into DateTime with Convert.ToDateTime, so
                    ' that output must be parseable there.
                    .TimeCreated = DateTimeFromQBToDB(VehicleRet.SelectSingleNode("./TimeCreated").InnerText)
                End If

                If Not VehicleRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(VehicleRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                If Not VehicleRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = VehicleRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not VehicleRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = VehicleRet.SelectSingleNode("./Name").InnerText
                End If

                If Not VehicleRet.SelectSingleNode("./IsActive") Is Nothing Then
                    ' IsActive stays as the reply's text; the Access, SQL Server and MySQL writers
                    ' convert it with Convert.ToBoolean, while the Oracle writer stores it as it
                    ' is.
                    .IsActive = VehicleRet.SelectSingleNode("./IsActive").InnerText
                End If

                If Not VehicleRet.SelectSingleNode("./Desc") Is Nothing Then
                    .Desc = VehicleRet.SelectSingleNode("./Desc").InnerText
                End If
            End With
            ' Appended only after every field is read; an exception while reading leaves this
            ' record out of the list and is logged and recorded instead.
            _vehicleList.Add(_vehicle)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop")
            Call NewError(TableNameQB, "WalkVehicleRet", ex.Message)
        End Try
    End Sub
End Class
