Imports Enumerations
Imports System.Xml
Imports SDKCore10.Module_SDKCore

Partial Public Class Employees

#Region "Events"

#End Region

#Region "Processing QuickBooks"

    ''' <summary>
    ''' Modify the record in QB using the object from the database
    ''' </summary>
    ''' <param name="_tempEmployee">An instance of the object containing the cloud record</param>
    ''' <remarks></remarks>
    Private Sub ModRecords(ByVal _tempEmployee As Employee, ByVal _requestID As Integer)
        'List
        Dim _parentListID As String
        Dim _checkResult As String
        Dim _originalEmployeeList As List(Of Employee)
        Dim _originalCustomFields As List(Of String)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Cancellation is checked only here, so a cancel raised later still lets this record
            ' finish.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _parentListID = ""
            _checkResult = ""

            ' An empty result means the record passed the pre-send check. Any other text is the
            ' message that is logged and stored as the error, and then no request is sent.
            _checkResult = _tempEmployee.CheckBeforeSend_ModRq
            _originalEmployeeList = New List(Of Employee)
            _originalCustomFields = New List(Of String)

            If _checkResult = "" Then
                'Send GET request to get Qb Original Record
                SendRequestToQB_ListID(TableNameQB, qbTableName.Employee, _tempEmployee.ListID)
                ' This fetches the record as it was before the edit. If the query fails,
                ' _originalEmployeeList stays empty and the custom field step cannot compare against it.
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Walk through the returned XML for the original record
                    WalkEmployeeQueryRs(_originalEmployeeList, gResponse, False, False)
                End If

                ' A response with status 3200 carries the current EditSequence. It is copied onto
                ' the record and the whole request is rebuilt. This repeats for as long as 3200
                ' comes back.
                Do
                    'Add the header of the XML
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    'Build mod request
                    _checkResult = _tempEmployee.BuildXml_ModRq
                    If _checkResult <> "" Then
                        ' A non-empty build result (BuildXml_ModRq has logged and recorded the
                        ' error) ends the method with no request sent, and the row is marked like a
                        ' failed modify.
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                        Return
                    End If

                    'Close the XML header
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Send the request
                    gResponse = gXmlBuilder.NewSendRequest

                    'Get the attributes from the response string
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim _tempEmployeeQuery As New List(Of Employee)
                        WalkEmployeeQueryRs(_tempEmployeeQuery, gResponse, False, True)
                        ' First throws if the response holds no record; the outer Catch logs it.
                        _tempEmployee.EditSequence = _tempEmployeeQuery.First.EditSequence
                    Else
                        Exit Do
                    End If

                Loop

                ' A QuickBooks error text overrides the status severity as the result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, gResponse & gResponseQBError))

                ' The counter grows only when the modify succeeded.
                'Record Event - update progress - RecordUpdated
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    employeeList = New List(Of Employee)
                    WalkEmployeeQueryRs(employeeList, gResponse, False, True)
                    ' The ListID from the modify response keys every custom field request and the
                    ' final re-query.
                    _parentListID = employeeList.First.ListID

                    '------------Custom Fields-----------

                    CustomFieldsListMaker(_tempEmployee.CustomField1, _tempEmployee.CustomField2, _tempEmployee.CustomField3, _tempEmployee.CustomField4, _tempEmployee.CustomField5, _tempEmployee.CustomField6, _tempEmployee.CustomField7, _tempEmployee.CustomField8, _tempEmployee.CustomField9, _tempEmployee.CustomField10, _tempEmployee.CustomField11, _tempEmployee.CustomField12, _tempEmployee.CustomField13, _tempEmployee.CustomField14, _tempEmployee.CustomField15)
                    Dim _fieldPosition As Integer = 0
                    ' If the pre-edit query returned nothing, First throws here and the outer
                    ' Catch skips all custom fields.
                    _originalCustomFields = CustomFieldsListCopier(_originalEmployeeList.First.CustomField1, _originalEmployeeList.First.CustomField2, _originalEmployeeList.First.CustomField3, _originalEmployeeList.First.CustomField4, _originalEmployeeList.First.CustomField5, _originalEmployeeList.First.CustomField6, _originalEmployeeList.First.CustomField7, _originalEmployeeList.First.CustomField8, _originalEmployeeList.First.CustomField9, _originalEmployeeList.First.CustomField10, _originalEmployeeList.First.CustomField11, _originalEmployeeList.First.CustomField12, _originalEmployeeList.First.CustomField13, _originalEmployeeList.First.CustomField14, _originalEmployeeList.First.CustomField15)

                    ' Fields are compared by position against the pre-edit values. _fieldPosition is
                    ' incremented before use, so it is the 1-based position of the field, and that
                    ' number is also the request ID. For example, a difference in the third field
                    ' sends request 3. Matching fields send nothing, and "Null" sends a delete
                    ' instead of a modify.
                    For Each CustomFieldName As String In gCustomFieldList
                        Dim _fieldPositionBefore As Integer = _fieldPosition
                        Try
                            If CustomFieldName = _originalCustomFields(_fieldPosition) Then
                                _fieldPosition += 1
                                Continue For
                            Else
                                _fieldPosition += 1
                                If CustomFieldName = "Null" Then
                                    BuildXmlTableHeaderDelRq("DataExt", _fieldPosition)
                                Else
                                    BuildXmlTableHeaderModRq("DataExt", _fieldPosition)
                                End If
                                If BuildDataExtMod(CustomFieldName, _fieldPosition, TableNameQB, _parentListID, "", "", "", "") = False Then
                                    Continue For
                                Else
                                    If CustomFieldName = "Null" Then
                                        BuildXmlTableFooterDelRq("DataExt")
                                    Else
                                        BuildXmlTableFooterModRq("DataExt")
                                    End If
                                    gResponse = gXmlBuilder.NewSendRequest
                                    If CustomFieldName = "Null" Then
                                        GetAttributesFromDelRs("DataExt")
                                    Else
                                        GetAttributesFromModRs("DataExt")
                                    End If
                                    ' A failed field is logged and the loop moves on, so one bad
                                    ' field does not stop the rest.
                                    If gStatusSeverity = "Error" Then
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & CustomFieldName, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & CustomFieldName, gMyName, False)
                                    End If
                                    gRequestXmlList.Add(Tuple.Create(_parentListID, gXmlBuilder.GetXmlRequest))
                                    gResponseXmlList.Add(Tuple.Create(_parentListID, gResponse & gResponseQBError))
                                End If
                            End If
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & CustomFieldName, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage & ". Custom Field: " & CustomFieldName, gMyName, False)
                            ' This keeps the position advancing once when a comparison or send
                            ' throws, for example when _originalCustomFields is shorter than
                            ' gCustomFieldList.
                            _fieldPosition = _fieldPositionBefore + 1
                        End Try
                    Next

                    '-------------EndCustomFields----------
                    SendRequestToQB_ListID(TableNameQB, qbTableName.Employee, _parentListID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        ' With refresh off, the row is marked only when gSetOperationFieldToResult
                        ' is set, and nothing is written back.
                        If gRefreshDatabase = True Then
                            'Walk through the returned XML for the updated record
                            employeeList = New List(Of Employee)
                            WalkEmployeeQueryRs(employeeList, gResponse, False, False)

                            'Turn the UserData into the actual UserData for storage on the database
                            employeeList.First.UserData = gUserData

                            'Update the database table for the qbTable
                            SendResponseToDatabase(employeeList)

                            ' SendResponseToDatabase swallows its own exceptions, so the row is
                            ' marked "Updated" even if the write failed.
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _parentListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                            End If
                        End If

                        gRequestXmlList.Add(Tuple.Create(_parentListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_parentListID, gResponse & gResponseQBError))
                    Else
                        ' This message gets an extra warning, but it is still logged as an error.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Employee Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Employee. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempEmployee.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEmployee.ListID, _checkResult))
                glog.LogEntry(gError, "Employee table. ListID: " & _tempEmployee.ListID & ". Error . " & _checkResult, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempEmployee.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkResult, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Employee table. ListID:" & _tempEmployee.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Processing Database"

    ''' <summary>
    ''' Update the local table with the latest records from QB
    ''' </summary>
    ''' <param name="_employeeList"></param>
    ''' <remarks></remarks>
    Private Sub SendResponseToDatabase(ByVal _employeeList As List(Of Employee))
        Try
            ' Both SQL Server types share one writer. Any other DbType writes nothing and raises
            ' no error.
            Select Case gDatabaseSchema.DbType
                Case Is = DatabaseType.Access
                    AccessPopulate(_employeeList)

                Case Is = DatabaseType.SQLServer
                    SQLServerPopulate(_employeeList)

                Case Is = DatabaseType.Azure
                    SQLServerPopulate(_employeeList)

                Case Is = DatabaseType.MySQL
                    MySQLServerPopulate(_employeeList)

                Case Is = DatabaseType.Oracle
                    OraclePopulate(_employeeList)
            End Select
        Catch ex As Exception
            ' This is logged only and not rethrown, so the caller cannot tell that the write
            ' failed.
            glog.LogEntry(gError, "Error Sending Employee Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

#End Region

End Class
