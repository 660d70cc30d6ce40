' Pushes one edited vendor from the database to QuickBooks and, when configured, copies the
' resulting QuickBooks record back into the database. ModRecords validates the vendor and reads
' the current QuickBooks copy. It then sends the modify request, retrying with a fresh edit
' sequence when QuickBooks rejects the old one, sends separate DataExt requests only for custom
' fields whose values changed, and finally queries the vendor again. SendResponseToDatabase writes
' a parsed vendor list through the populate routine for the configured database type. State passes
' through shared globals such as gResponse, gStatusSeverity, gStatusCode, gOperationResult and
' gXmlBuilder, so each send must be followed by its matching attribute parse before those values
' are read.
Imports SDKDB10
Imports DbIDKEY = SDKDB10.ID_Keys

Partial Public Class Vendors

    ''' <summary>
    ''' Failures are logged through NewError and glog rather than thrown, and request/response pairs
    ''' are appended to gRequestXmlList and gResponseXmlList keyed by ListID; an exception from any
    ''' step ends in the outer Catch, which logs without setting gOperationResult or the operation
    ''' field.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempVendor As Vendor, ByVal _requestID As Integer)
        Dim _responseListID As String = ""
        Dim _checkvariable As String = ""
        Dim _oldVendorList As New List(Of Vendor)
        Dim _fieldDictionary As New List(Of String)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only here, before any QuickBooks traffic, so a cancel raised
            ' later is not seen by this method.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' An empty string means the vendor passed validation; any other value is the error
            ' text, which the final Else branch records.
            _checkvariable = _tempVendor.CheckBeforeSend_ModRq()
            If _checkvariable = "" Then
                ' Snapshot of the vendor as QuickBooks holds it before the change; its custom
                ' field values are the baseline compared against the new ones after a successful
                ' modify.
                SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Vendor, _tempVendor.ListID)
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    WalkVendorQueryRs(_oldVendorList, gResponse)
                End If

                ' Each pass rebuilds the whole request from _tempVendor, so an EditSequence
                ' updated after a 3200 reply goes out on the next pass; any other status code ends
                ' the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    _checkvariable = _tempVendor.BuildXml_ModRq
                    If _checkvariable <> "" Then
                        ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                        ' error) marks the row as a failed modify and leaves the method before
                        ' anything is sent or counted. This check runs again on every retry pass.
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, _checkvariable))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub 'Has false data and won't be send to QuickBooks.
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Sends request to QuickBooks
                    gResponse = gXmlBuilder.NewSendRequest()

                    'Here we handle the response. Get the error code and check what is the need to do if error code is 3200.
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then 'StatusCode 3200 means that the record has the wrong edit sequence.
                        Dim _tempRefreshVendorList As New List(Of Vendor)
                        ' The edit sequence is read from the parsed 3200 reply itself, without a
                        ' separate query before retrying.
                        WalkVendorQueryRs(_tempRefreshVendorList, gResponse, False, True)
                        _tempVendor.EditSequence = _tempRefreshVendorList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' A non-empty QuickBooks error text overrides the status severity, so
                ' gOperationResult becomes "Error" whatever the severity says.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Recorded once per vendor after the loop, so only the last attempt's request and
                ' response are kept.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, gResponse & gResponseQBError))
                'This if will send a message for any response does not have error . If the response have error actions will be taken in the else condition.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Counted only when the modify succeeded.
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' vendorList is not local to this method; it is replaced here with the parsed
                    ' modify reply, whose ListID keys every later request in this branch.
                    vendorList = New List(Of Vendor)
                    WalkVendorQueryRs(vendorList, gResponse, False, True)
                    _responseListID = vendorList.First.ListID

                    ' New values come from _tempVendor; the loop below walks gCustomFieldList
                    ' position by position against the old values returned by
                    ' CustomFieldsListCopier.
                    CustomFieldsListMaker(_tempVendor.CustomField1, _tempVendor.CustomField2, _tempVendor.CustomField3, _tempVendor.CustomField4,
                            _tempVendor.CustomField5, _tempVendor.CustomField6, _tempVendor.CustomField7, _tempVendor.CustomField8, _tempVendor.CustomField9,
                            _tempVendor.CustomField10, _tempVendor.CustomField11, _tempVendor.CustomField12, _tempVendor.CustomField13, _tempVendor.CustomField14,
                            _tempVendor.CustomField15)
                    Dim _customFieldIndex As Integer = 0
                    _fieldDictionary = New List(Of String)
                    ' Uses the pre-change snapshot from the first query; First throws if that
                    ' query returned no vendor, which skips the custom fields and the refresh and
                    ' reaches the outer Catch.
                    _fieldDictionary = CustomFieldsListCopier(_oldVendorList.First.CustomField1, _oldVendorList.First.CustomField2, _oldVendorList.First.CustomField3, _oldVendorList.First.CustomField4,
                            _oldVendorList.First.CustomField5, _oldVendorList.First.CustomField6, _oldVendorList.First.CustomField7, _oldVendorList.First.CustomField8, _oldVendorList.First.CustomField9,
                            _oldVendorList.First.CustomField10, _oldVendorList.First.CustomField11, _oldVendorList.First.CustomField12, _oldVendorList.First.CustomField13, _oldVendorList.First.CustomField14,
                            _oldVendorList.First.CustomField15)

                    ' _customFieldIndex is 0-based when indexing the old values and becomes the
                    ' 1-based field position once incremented. Example: new values A, "Null", C
                    ' against old A, B, D: position 1 matches and is skipped; position 2 differs
                    ' and "Null" sends a DataExt delete with index 2; position 3 differs and sends
                    ' a DataExt modify with index 3.
                    For Each _customField As String In gCustomFieldList
                        Dim _customFieldStart As Integer = _customFieldIndex
                        Try
                            If _customField = _fieldDictionary(_customFieldIndex) Then
                                _customFieldIndex = _customFieldIndex + 1
                            Else
                                _customFieldIndex = _customFieldIndex + 1


                                ' The literal "Null" marks a cleared field, so it is deleted
                                ' rather than modified.
                                If _customField = "Null" Then
                                    BuildXmlTableHeaderDelRq("DataExt", _customFieldIndex)
                                Else
                                    BuildXmlTableHeaderModRq("DataExt", _customFieldIndex)
                                End If
                                ' When BuildDataExtMod returns False nothing is sent or logged for
                                ' this field; the index has already advanced, so later fields keep
                                ' their positions.
                                If BuildDataExtMod(_customField, _customFieldIndex, TableNameQB, _responseListID) = False Then
                                    Continue For
                                End If
                                If _customField = "Null" Then
                                    BuildXmlTableFooterDelRq("DataExt")
                                Else
                                    BuildXmlTableFooterModRq("DataExt")
                                End If

                                'Sends request to QuickBooks
                                gResponse = gXmlBuilder.NewSendRequest()

                                If _customField = "Null" Then
                                    GetAttributesFromDelRs("DataExt")
                                Else
                                    GetAttributesFromModRs("DataExt")
                                End If

                                ' A failed custom field is recorded but does not change
                                ' gOperationResult or stop the remaining fields.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _customField, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & gStatusMessage & ". Custom Field: " & _customField, gMyName)
                                End If

                                gRequestXmlList.Add(Tuple.Create(Of String, String)(_responseListID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(_responseListID, gResponse & gResponseQBError))
                            End If

                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _customField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & ex.Message & ". Custom Field: " & _customField, gMyName)
                            ' Restores alignment whether the exception came before or after the
                            ' increment, e.g. when the old-values list is shorter than
                            ' gCustomFieldList, so the next field is still compared at its own
                            ' position.
                            _customFieldIndex = _customFieldStart + 1
                        End Try
                    Next

                    ' Queries again by the ListID from the modify reply, so the copy read back
                    ' comes after all custom field requests.
                    SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Vendor, _responseListID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        If gRefreshDatabase = True Then
                            vendorList = New List(Of Vendor)
                            WalkVendorQueryRs(vendorList, gResponse)
                            ' gUserData is stamped on the first refreshed vendor before it is
                            ' written.
                            vendorList.First.UserData = gUserData
                            SendResponseToDatabase(vendorList)
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _responseListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without a database refresh, the operation field is touched only when
                            ' gSetOperationFieldToResult is set, and it is keyed by the original
                            ' ListID rather than the one from the reply.
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                            End If
                        End If

                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_responseListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_responseListID, gResponse & gResponseQBError))
                    Else
                        ' This message gets an extra warning; every refresh failure is still
                        ' logged and recorded as an error, while gOperationResult keeps the value
                        ' set after the modify.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Vendor Table. " & gStatusMessage, gMyName)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' Reached when the modify reply had Error severity or was empty; the operation
                    ' field is set to "Error" here without checking gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' The request entry is empty because no XML was built, and the validation text is
                ' recorded as the response.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVendor.ListID, _checkvariable))
                glog.LogEntry(gError, "Vendor table. ListID: " & _tempVendor.ListID & ". Error . " & _checkvariable, gMyName)

                ' Unlike the other failure paths, the operation field here is written only when
                ' gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _checkvariable, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Vendor table. ListID:" & _tempVendor.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Azure shares the SQL Server routine; any other DbType writes nothing, and populate
    ''' exceptions are only logged, so ModRecords still sets "Updated" after calling this.
    ''' </summary>
    Public Sub SendResponseToDatabase(ByVal _vendorList As List(Of Vendor))
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_vendorList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_vendorList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_vendorList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_vendorList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_vendorList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Vendor Response to database. " & ex.Message, gMyName)
        End Try
    End Sub

End Class
