' Pushes pending employee changes from the local database to QuickBooks and, when database refresh
' is on, writes the records QuickBooks then holds back to the database. UpdateQB gathers the rows
' marked for refresh, update, add and delete into one list. It attaches each row's additional
' contacts, notes and earnings, then hands the row to the handler named by its Operation value.
' The handlers share the class's state: the request builder, the last response and its status
' fields, the running counters, and gIDKEYUpdating and gUserData, which UpdateQB sets for each row
' before dispatch. Request and response pairs go to gRequestXmlList and gResponseXmlList keyed by
' ListID, and outcomes are written back through the row's Operation field.
Imports System.IO
Imports System.Linq
Imports System.Security.Cryptography
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10

Partial Public Class Employees

    'Update to QB
    Public Const TableNameQB As String = "Employee"
    ''' <summary>
    ''' TableNameQB names the QuickBooks object in request building, error records and the trace.
    ''' TableNameDB is the local table name used for the four pending-row queries, the Operation
    ''' field updates and row deletion.
    ''' </summary>
    Public Const TableNameDB As String = "employee"

    ''' <summary>
    ''' Returns True once every collected row has been tried, even if some rows failed, since
    ''' per-row failures are only logged and recorded. Returns False on cancellation or when an
    ''' error escapes the per-row handling, for example while loading rows.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Employee table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Employee table.")

            ' Resets the sent counter and the request and response logs so they hold only this
            ' run. requestID starts at 1 and is handed to the add and update builders as the
            ' message's request ID.
            gRecordSent = 0
            Dim requestID = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()

            'refresh list

            employeeListToUpd = New List(Of Employee)()

            ' The four queries fill one list in the order refresh, update, add, delete, which is
            ' also the order in which rows are processed. Dispatch later reads each row's own
            ' Operation value, not which query returned it. A Nothing reader means that query
            ' contributes no rows.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read

                    Dim _tempEmployee As Employee
                    _tempEmployee = New Employee

                    _tempEmployee.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(_tempEmployee) 'update 10-02-2018

                Loop
                ' Each reader is closed before dataReaderObject is reassigned to the next query,
                ' so only one reader is open at a time.
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempEmployee As Employee
                    _tempEmployee = New Employee
                    _tempEmployee.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(_tempEmployee)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempEmployee As Employee
                    _tempEmployee = New Employee
                    _tempEmployee.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(_tempEmployee)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempEmployee As Employee
                    _tempEmployee = New Employee
                    _tempEmployee.SetDataFromDB(dataReaderObject)
                    employeeListToUpd.Add(_tempEmployee)
                Loop
                dataReaderObject.Close()
            End If

            ' Checked once all four queries are read, before any child rows are loaded, so a
            ' cancel here sends nothing to QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Each collected row is completed with its child rows, looked up by the parent's
            ' ListID in three child tables. These are the same three tables that a delete or a
            ' refreshed add clears locally.
            For Each _tempEmployee In employeeListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", _tempEmployee.ListID)
                Dim _tempAdditionalContact As AdditionalContact
                Do While dataReaderObject.Read

                    _tempAdditionalContact = New AdditionalContact()
                    _tempAdditionalContact.SetDataFromDB(dataReaderObject)
                    _tempEmployee.additionalContactList.Add(_tempAdditionalContact)
                Loop
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", _tempEmployee.ListID)
                Dim _tempAdditionalNotesRet As AdditionalNotesRet
                Do While dataReaderObject.Read

                    _tempAdditionalNotesRet = New AdditionalNotesRet()
                    _tempAdditionalNotesRet.SetDataFromDB(dataReaderObject)
                    _tempEmployee.AdditionalNotesRetList.Add(_tempAdditionalNotesRet)
                Loop
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("earningsret", _tempEmployee.ListID)
                Dim _tempEarnings As Earnings
                Do While dataReaderObject.Read

                    _tempEarnings = New Earnings()
                    _tempEarnings.SetDataFromDB(dataReaderObject)
                    _tempEmployee.earningsList.Add(_tempEarnings)
                Loop
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next


            'Set initial counters
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            ' The totals come from the table entry for gCurrentTableNameDB, not from TableNameDB.
            ' The handlers pass them as the second argument of RecordEvent, so the third of ten
            ' adds raises RecordEvent(3, 10).
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount


            For Each _tempEmployee In employeeListToUpd
                Try

                    ' gIDKEYUpdating and gUserData are read by the handlers rather than passed to
                    ' them. RefreshRecords queries QuickBooks by gIDKEYUpdating, the refresh paths
                    ' copy gUserData onto the reloaded record, and error entries are tagged with
                    ' gIDKEYUpdating.
                    gIDKEYUpdating = _tempEmployee.ListID
                    gUserData = _tempEmployee.UserData

                    ' Operation is compared case-sensitively with four fixed words. A row with any
                    ' other value is passed over without a request, but it still uses up a request
                    ' ID.
                    If _tempEmployee.Operation = "delete" Then DeleteRecords(_tempEmployee)
                    If _tempEmployee.Operation = "add" Then AddRecords(_tempEmployee, requestID)
                    If _tempEmployee.Operation = "update" Then ModRecords(_tempEmployee, requestID)
                    If _tempEmployee.Operation = "refresh" Then RefreshRecords(_tempEmployee)

                    requestID += 1


                Catch ex As Exception
                    ' requestID advances in both the normal and the failing path, so the fourth
                    ' row in the list always gets request ID 4 whatever happened to the rows
                    ' before it.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)

                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For

                End Try

                ' Cancellation is checked after each row, so a row already in progress finishes
                ' before the loop stops.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Reached only when the loop runs to the end; a cancel or an escaping error returns
            ' before the trace is saved.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            ' The reader may still be open if the failure happened mid-read, so it is closed here
            ' before logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reloads one employee from QuickBooks by gIDKEYUpdating and overwrites the local copy,
    ''' without sending any change to QuickBooks.
    ''' </summary>
    Private Sub RefreshRecords(_tempEmployee As Employee)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' GetAttributes loads this query's outcome into gStatusSeverity, gStatusMessage and
            ' gResponse, which the test below reads. An empty response counts as failure even
            ' without an error severity.
            SendRequestToQB_ListID("Employee", qbTableName.Employee, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            If gStatusSeverity <> "Error" And gResponse <> "" Then

                employeeList = New List(Of Employee)()

                WalkEmployeeQueryRs(employeeList, gResponse, False, False)

                ' The reloaded record takes the local row's UserData, so that value survives the
                ' overwrite done by SendResponseToDatabase.
                employeeList.First().UserData = gUserData

                SendResponseToDatabase(employeeList)

                ' gOperationResult is set before SetOperationFieldListID, which is how the result
                ' text reaches the row's Operation field. The row is found by the ListID that
                ' QuickBooks returned.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, employeeList.First().ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found case only adds a warning; the failure is still logged and recorded
                ' as an error below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database Employee Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' In trial mode nothing is sent or changed and no error is recorded, only a warning logged, so
    ''' the row's Operation field is left as it was.
    ''' </summary>
    Private Sub DeleteRecords(_tempEmployee As Employee)
        Try
            'Will update to QB only if the sync is not in trial mode
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The outcome is read from gStatusCode, where "0" means success. The request and
            ' response are logged whether or not the delete succeeded, with any QuickBooks error
            ' text appended to the response.
            DeleteListRecordFromQB(_tempEmployee.ListID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))
            'End of Update 12-05-2018 Iteration I
            If gStatusCode = "0" Then
                ' Reported against gRecordDeleteCount, the total that UpdateQB read from the table
                ' entry before the loop.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempEmployee.ListID, gMyName, False)

                If gRefreshDatabase Then  'Delete only when Refresh = true

                    ' Child rows are removed before the parent row, using the same three child
                    ' tables UpdateQB loaded from.
                    DeleteChildRecordFromDB("additionalcontactret", _tempEmployee.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", _tempEmployee.ListID)
                    DeleteChildRecordFromDB("earningsret", _tempEmployee.ListID)

                    DeleteListRecordFromDB(TableNameDB, _tempEmployee.ListID, False)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempEmployee.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                ' A failed delete always records an error. The row's Operation field is set to
                ' Error only when gSetOperationFieldToResult is on; otherwise the row stays marked
                ' for delete.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Employee. Record: " & _tempEmployee.ListID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    'update Operation field on db
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    'Add and Update records in QuickBooks

    Private Sub AddRecords(_tempEmployee As Employee, _requestID As Integer)
        ' Runs a pre-send check, then builds and sends one add request under _requestID. On
        ' success it applies custom fields as separate DataExt requests and, with refresh on,
        ' replaces the local row with the record QuickBooks now holds.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim _retInsert As String = ""
            Dim _strErrTemp As String = ""

            ' CheckBeforeSend_AddRq returns an empty string when the row can be sent, and
            ' otherwise the reason. That reason becomes the logged response and error text in the
            ' final Else branch.
            _strErrTemp = _tempEmployee.CheckBeforeSend_AddRq()

            If _strErrTemp = "" Then 'proceed
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result (BuildXml_AddRq has logged and recorded the error) ends the add
                ' before any request is sent; the row is marked like a failed add, but not counted.
                _strErrTemp = _tempEmployee.BuildXml_AddRq()
                If _strErrTemp <> "" Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                    Exit Sub
                Else
                    'Table Footer
                    BuildXmlTableFooterAddRq(TableNameQB)
                    ' NewSendRequest sends the assembled header, body and footer and returns the
                    ' raw response. GetAttributesFromAddRs then sets the status fields that the
                    ' checks below read.
                    gResponse = gXmlBuilder.NewSendRequest
                    'Load the old response structure to continue working normally. 
                    'It had code dependencies with the old XMLRequest object
                    GetAttributesFromAddRs(TableNameQB)

                    'Update 04-23-2018 Iteration G
                    If gResponseQBError <> "" Then

                        ' Any QuickBooks error text forces Error. Otherwise the severity itself
                        ' becomes a provisional result, which the later branches overwrite with
                        ' Added or Error.
                        gOperationResult = "Error"

                    Else

                        gOperationResult = gStatusSeverity
                    End If
                    'end of update 04-23-2018

                    gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))


                    ' Success needs both a non-error severity and a non-empty response. And
                    ' evaluates both sides, which is harmless here since both are plain string
                    ' comparisons.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        'Delete only when Refresh = true
                        If gRefreshDatabase Then

                            ' With refresh on, the local row and its children are dropped under
                            ' the old ListID, because the record is reloaded further down under
                            ' the ListID that QuickBooks assigned.
                            DeleteChildRecordFromDB("additionalcontactret", _tempEmployee.ListID)
                            DeleteChildRecordFromDB("additionalnotesret", _tempEmployee.ListID)
                            DeleteChildRecordFromDB("earningsret", _tempEmployee.ListID)

                            DeleteListRecordFromDB(TableNameDB, _tempEmployee.ListID, False)
                        End If


                        employeeList = New List(Of Employee)()
                        ' Parsing the add response yields the new record, whose ListID is the
                        ' target of the custom-field requests and of the reload. First throws if
                        ' the response holds no employee, and the outer Catch turns that into a
                        ' logged error.
                        WalkEmployeeQueryRs(employeeList, gResponse, True, False)

                        'Update 11-23-2017 Fields to update
                        Dim _strResponseEmployeeId As String = employeeList.First().ListID
                        'All tables return the object ID
                        'After object is created, we need to add the custom fields if necessary

                        'Create a list with the available CF into a list
                        CustomFieldsListMaker(_tempEmployee.CustomField1, _tempEmployee.CustomField2, _tempEmployee.CustomField3, _tempEmployee.CustomField4, _tempEmployee.CustomField5, _tempEmployee.CustomField6, _tempEmployee.CustomField7, _tempEmployee.CustomField8, _tempEmployee.CustomField9, _tempEmployee.CustomField10, _tempEmployee.CustomField11, _tempEmployee.CustomField12, _tempEmployee.CustomField13, _tempEmployee.CustomField14, _tempEmployee.CustomField15)
                        'Iterate that list to add custom field with 1 request message for each CF added

                        Dim _tempCustomFieldLines = 0
                        ' The request ID starts at 1 and goes up once per field. It is also the
                        ' field's position, so a field that throws does not shift the next one.
                        For Each CustomFieldItem In gCustomFieldList


                            ' Each field has its own Try, so a failure is logged and the loop
                            ' moves on to the next field.
                            Try

                                _tempCustomFieldLines = _tempCustomFieldLines + 1

                                BuildXmlTableHeaderModRq("DataExt", _tempCustomFieldLines)

                                'Add the custom field
                                If BuildDataExtAdd(CustomFieldItem, _tempCustomFieldLines, TableNameQB, _strResponseEmployeeId, "", "", "", "") = False Then
                                    ' When BuildDataExtAdd returns False the field is skipped
                                    ' without sending, and its request number is not reused.
                                    Continue For
                                End If

                                'Table Footer
                                BuildXmlTableFooterModRq("DataExt")
                                'All good! Send
                                gResponse = gXmlBuilder.NewSendRequest()
                                'Load the old response structure to continue working normally. 
                                'It had code dependencies with the old XMLRequest object
                                GetAttributesFromModRs("DataExt")

                                ' A failed custom field is recorded as an error but does not undo
                                ' the add or change gOperationResult; the employee still counts as
                                ' added.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & CustomFieldItem, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & CustomFieldItem, gMyName, False)

                                End If
                                ' These entries are keyed by the new QuickBooks ListID, while the
                                ' add request's entries are keyed by the local ListID.
                                gRequestXmlList.Add(Tuple.Create(_strResponseEmployeeId, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(_strResponseEmployeeId, gResponse & gResponseQBError))

                                'End of Update 12-05-2018 Iteration I

                            Catch ex As Exception
                                NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & CustomFieldItem, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & CustomFieldItem, gMyName, False)
                                'Continue on error
                            End Try
                        Next
                        'End of Update 11-23-2017 Fields to update

                        If gRefreshDatabase Then
                            ' With refresh on, the new record is queried back by its new ListID
                            ' after all custom-field requests have been sent.
                            SendRequestToQB_ListID("Employee", qbTableName.Employee, _strResponseEmployeeId)
                            GetAttributes(TableNameQB)

                            If gStatusSeverity <> "Error" And gResponse <> "" Then

                                employeeList = New List(Of Employee)()

                                WalkEmployeeQueryRs(employeeList, gResponse, False, False)

                                employeeList.First().UserData = gUserData

                                SendResponseToDatabase(employeeList)

                                ' Added is written to the row carrying the new ListID, which
                                ' SendResponseToDatabase has just stored.
                                gOperationResult = "Added"
                                SetOperationFieldListID(TableNameDB, employeeList.First().ListID)

                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                                    glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                                End If

                                glog.LogEntry(gError, "Error Populating  Employee   Table. " & gStatusMessage, gMyName, False)
                                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)

                            End If
                        Else
                            ' Without refresh, the row keeps its local ListID and is marked Added
                            ' only when gSetOperationFieldToResult is on.
                            If gSetOperationFieldToResult Then
                                'update Operation field on db
                                gOperationResult = "Added"
                                SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                            End If
                        End If

                    Else
                        ' A rejected add always marks the row as Error, regardless of
                        ' gSetOperationFieldToResult, unlike the failed-check branch below and a
                        ' failed delete.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: Employee. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)

                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                'not good yet
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                ' The response entry holds the check's message instead of a QuickBooks reply,
                ' since no request was sent.
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, _strErrTemp))
                glog.LogEntry(gError, "Employee table. ListID: " & _tempEmployee.ListID & ". Error . " & _strErrTemp, gMyName, False)

                If gSetOperationFieldToResult Then
                    'update Operation field on db
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                End If

                NewError(TableNameQB, "AddRecords", _strErrTemp, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Any exception that escapes ends here with a logged error, including one thrown after
            ' QuickBooks accepted the add. It is not rethrown, so UpdateQB moves on to the next
            ' row.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
