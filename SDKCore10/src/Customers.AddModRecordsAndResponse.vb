Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports DataAccess
Imports Enumerations

Partial Public Class Customers

    'Every table must have properties and event declarations 

    ''' <summary>
    ''' Sends one database customer as an Add request, then writes its custom fields, then
    ''' optionally replaces the local row with the record read back from QuickBooks. Failures are
    ''' logged and recorded rather than thrown.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCustomer As Customer, _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'Process Cancel 
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim check As String = ""
            Dim qbListID As String = ""

            'Check to make sure all required fields are filled. And valid. 
            check = _tempCustomer.CheckBeforeSend_AddRq()


            'If all required fields are filled then build the header. 
            If check = "" Then
                'Build the Customer Add Request header. 
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'If all required are filled then add the required fields to the request. 
                check = _tempCustomer.BuildXml_AddRq()
                If check = "" Then
                    'Build the footer and send the request to QuickBooks. 
                    BuildXmlTableFooterAddRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    'Get the attributes and any error codes from the Response
                    Call GetAttributesFromAddRs(TableNameQB)

                    ' The result is "Error" when QuickBooks returned error text; otherwise it
                    ' takes the response's status severity.
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If
                    gRequestXmlList.Add(Tuple.Create(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempCustomer.ListID, gResponse + gResponseQBError))

                    ' Continues only when the severity is not Error and a response actually came
                    ' back. Only then is the add counted.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded = gRecordAdded + 1
                        'Record Event Changed 
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        'If the global variable is true update the database with the AddRs data. 
                        If gRefreshDatabase Then
                            ' Sub Child Tables Delete Change from here.
                            DeleteChildRecordFromDB("additionalcontactret", _tempCustomer.ListID)
                            For Each contactsretX As ContactsRet In _tempCustomer.contactsRetList
                                DeleteChildRecordFromDB("additionalcontactret", contactsretX.ListID)
                            Next
                            DeleteChildRecordFromDB("contactsret", _tempCustomer.ListID)
                            DeleteChildRecordFromDB("additionalnotesret", _tempCustomer.ListID)
                            DeleteChildRecordFromDB("shiptoaddressret", _tempCustomer.ListID)
                            DeleteListRecordFromDB(TableNameDB, _tempCustomer.ListID, False)
                            'Status Event Changed. 
                            RaiseEvent StatusEvent("Record deleted on the database...")
                        End If
                        'Set the attributes from the ADD Response to be returned to a variable. 
                        customerList = New List(Of Customer)
                        WalkCustomerQueryRs(customerList, gResponse, True, False, False)

                        ' qbListID is the ListID QuickBooks assigned on the add. The custom field
                        ' requests and the refresh query use it, not the database ListID.
                        qbListID = (From ret0 In customerList Select ret0.ListID).First

                        'Make custom field list. 
                        CustomFieldsListMaker(_tempCustomer.CustomField1, _tempCustomer.CustomField2, _tempCustomer.CustomField3, _tempCustomer.CustomField4, _tempCustomer.CustomField5, _tempCustomer.CustomField6, _tempCustomer.CustomField7, _tempCustomer.CustomField8, _tempCustomer.CustomField9, _tempCustomer.CustomField10, _tempCustomer.CustomField11, _tempCustomer.CustomField12, _tempCustomer.CustomField13, _tempCustomer.CustomField14, _tempCustomer.CustomField15)

                        'Send each custom field to QuickBooks. 
                        Dim fieldNumber As Integer = 0
                        For Each customfieldx As String In gCustomFieldList
                            Try
                                fieldNumber += 1
                                ' fieldNumber is the 1-based custom field number. It serves as both the
                                ' request ID and the field position passed to BuildDataExtAdd.
                                BuildXmlTableHeaderModRq("DataExt", fieldNumber)
                                If BuildDataExtAdd(customfieldx, fieldNumber, TableNameQB, qbListID, "", "", "", "") = True Then
                                    'Added a new footer that only adds the refernce table for todays data
                                    BuildXmlTableFooterModRq("DataExt")
                                    gResponse = gXmlBuilder.NewSendRequest
                                    Call GetAttributesFromModRs("DataExt")
                                    If gStatusSeverity = "Error" Then
                                        ' A failed custom field is logged and the loop moves on.
                                        ' The customer add stays in place, and the remaining
                                        ' fields are still sent.
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customfieldx, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & customfieldx, gMyName, False)
                                    End If
                                    gRequestXmlList.Add(Tuple.Create(qbListID, gXmlBuilder.GetXmlRequest))
                                    gResponseXmlList.Add(Tuple.Create(qbListID, gResponse + gResponseQBError))
                                End If
                                'send mod response to quickbooks to update related lookup table.
                            Catch ex As Exception
                                ' An exception on one field is logged and the loop continues with
                                ' the next field.
                                NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & customfieldx, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & customfieldx, gMyName, False)
                                Continue For
                            End Try
                        Next
                        'End customField loop. 

                        ' Populate record after the add has completed
                        ' Create a new response from qb for the database 
                        SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, qbListID)
                        Call GetAttributes(TableNameQB)

                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            'if the global variable is true update the database with the AddRs data. 
                            If gRefreshDatabase Then
                                customerList = New List(Of Customer)
                                WalkCustomerQueryRs(customerList, gResponse, False, False, False)
                                'Have to set the UserData
                                customerList.First.UserData = gUserData

                                SendResponseToDatabase(customerList)
                                gOperationResult = "Added"
                                ' After a refresh the row exists under the QuickBooks ListID, so
                                ' the operation field is set by that ID. Without a refresh, the
                                ' branch below uses the database ListID.
                                SetOperationFieldListID(TableNameDB, (From ret0 As Customer In customerList Select ret0).First.ListID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else

                                If gSetOperationFieldToResult Then
                                    gOperationResult = "Added"
                                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                                End If
                            End If
                        Else
                            ' Matches only this exact message text; any other wording gets just
                            ' the error entry below.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Customer   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' The add failed, so the operation field is set to Error regardless of
                        ' gSetOperationFieldToResult.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: Customer. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                Else
                    ' The request could not be built, so the record is marked as a failed add.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                'If all required fields are not present. Then dont add the request. 

                'Set the request to be returned in the XMLRequest events. 
                gRequestXmlList.Add(Tuple.Create(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                ' The response slot gets the validation message, because nothing was sent to
                ' QuickBooks for this record.
                gResponseXmlList.Add(Tuple.Create(_tempCustomer.ListID, check))
                glog.LogEntry(gError, "Customer table. ListID: " + _tempCustomer.ListID + ". Error . " & check, gMyName, False)

                'Set the operations field to error.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                End If

                'Create new error in the errorqbd table. 
                NewError(TableNameQB, "AddRecords", check, gIDKEYUpdating)

                'Return a status event. 
                RaiseEvent StatusEvent("Error parsing record from database...")


            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Customer table. ListID:" + _tempCustomer.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one database customer as a Mod request, retrying on a stale EditSequence. It then
    ''' sends only the custom fields that differ from QuickBooks, and optionally refreshes the local
    ''' row.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCustomer As Customer, _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            'Process Cancel 
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim check As String = ""
            Dim qbListID As String = ""
            Dim qbCustomerList As New List(Of Customer)
            Dim qbCustomFieldList As New List(Of String)

            'Check to make sure all required fields are filled. And valid. 
            check = _tempCustomer.CheckBeforeSend_ModRq()

            If check = "" Then
                ' Reads the record as it now stands in QuickBooks into qbCustomerList before modifying
                ' it. Its custom fields are what each database value is compared against further
                ' down.
                SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, _tempCustomer.ListID)
                Call GetAttributes(TableNameQB)

                'If the status severity is not error and there is a response from quickbooks then walk the response. 
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Walk customer Query Rs
                    WalkCustomerQueryRs(qbCustomerList, gResponse, False, False, False)
                End If

                ' Retries the Mod request while QuickBooks answers with status code 3200 (stale
                ' EditSequence). Each pass takes the current EditSequence from that response and
                ' rebuilds the request. There is no pass limit; the loop ends only on a different
                ' status code or a build failure.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    check = _tempCustomer.BuildXml_ModRq
                    If check = "" Then
                        BuildXmlTableFooterModRq(TableNameQB)
                        gResponse = gXmlBuilder.NewSendRequest
                        'Get the attributes and any error codes from the Response
                        Call GetAttributesFromModRs(TableNameQB)
                        'Catch errors "The provided EditSequence is not the latest."
                        If gStatusCode = "3200" Then
                            ' The 3200 response carries the current record; its first entry
                            ' supplies the EditSequence for the next pass.
                            Dim currentCustomerList As New List(Of Customer)
                            'Walk customer Query Rs
                            WalkCustomerQueryRs(currentCustomerList, gResponse, False, True, False)
                            'Edit Sequence
                            _tempCustomer.EditSequence = (From ret0 In currentCustomerList Select ret0.EditSequence).First
                        Else
                            Exit Do
                        End If
                    Else
                        ' The request could not be built, so the record is marked as a failed
                        ' modify.
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If

                Loop

                ' gResponse now holds the last Mod response from the loop above.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCustomer.ListID, gResponse + gResponseQBError))
                ' The update is counted and RecordEvent raised only when the modify succeeded.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    'Record Event Changed 
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    'Set the attributes from the MOD Response to be returned to a variable. 
                    customerList = New List(Of Customer)
                    'Walk customer Query Rs
                    WalkCustomerQueryRs(customerList, gResponse, False, True, False)
                    'Set The ListID to be the ListID Returned from QuickBOoks. so Updates can be called. 
                    qbListID = (From ret0 In customerList Select ret0.ListID).First

                    'Make custom field list. 
                    CustomFieldsListMaker(_tempCustomer.CustomField1, _tempCustomer.CustomField2, _tempCustomer.CustomField3, _tempCustomer.CustomField4, _tempCustomer.CustomField5, _tempCustomer.CustomField6, _tempCustomer.CustomField7, _tempCustomer.CustomField8, _tempCustomer.CustomField9, _tempCustomer.CustomField10, _tempCustomer.CustomField11, _tempCustomer.CustomField12, _tempCustomer.CustomField13, _tempCustomer.CustomField14, _tempCustomer.CustomField15)

                    'Some of the custom fields from the database may be the same as the existing record on QuickBooks 
                    'Get the information from the list first into a list from the add Rs to see the actual content of the quickbooks custom fields. 
                    Dim x As Integer = 0
                    qbCustomFieldList = New List(Of String)
                    ' qbCustomFieldList holds the QuickBooks custom fields in the same order as
                    ' gCustomFieldList, so both are read by the same position x. If the earlier
                    ' read returned nothing, qbCustomFieldList stays empty and every field is sent.
                    If qbCustomerList.Count > 0 Then
                        qbCustomFieldList = CustomFieldsListCopier((From ret In qbCustomerList Select ret.CustomField1).First, (From ret In qbCustomerList Select ret.CustomField2).First, (From ret In qbCustomerList Select ret.CustomField3).First, (From ret In qbCustomerList Select ret.CustomField4).First, (From ret In qbCustomerList Select ret.CustomField5).First, (From ret In qbCustomerList Select ret.CustomField6).First, (From ret In qbCustomerList Select ret.CustomField7).First, (From ret In qbCustomerList Select ret.CustomField8).First, (From ret In qbCustomerList Select ret.CustomField9).First, (From ret In qbCustomerList Select ret.CustomField10).First, (From ret In qbCustomerList Select ret.CustomField11).First, (From ret In qbCustomerList Select ret.CustomField12).First, (From ret In qbCustomerList Select ret.CustomField13).First, (From ret In qbCustomerList Select ret.CustomField14).First, (From ret In qbCustomerList Select ret.CustomField15).First)
                    End If
                    For Each customfieldx As String In gCustomFieldList
                        Try
                            ' Fields whose value already matches QuickBooks are skipped. x is
                            ' advanced first, so it equals the 1-based field number used
                            ' in the request below.
                            x += 1
                            If x <= qbCustomFieldList.Count AndAlso customfieldx = qbCustomFieldList(x - 1) Then
                                Continue For
                            End If
                            'if the database is empty and the value is different than the one from quickbooks you will 
                            'now delete the value in quickbooks
                            If customfieldx = "Null" Then
                                'Delete the CustomField in QuickBooks if the CustomField in the database is an empty value but was not empty in QuickBooks. 
                                BuildXmlTableHeaderDelRq("DataExt", x)
                            Else
                                BuildXmlTableHeaderModRq("DataExt", x)
                            End If
                            If BuildDataExtMod(customfieldx, x, TableNameQB, qbListID, "", "", "", "") = True Then
                                'Added a new footer that only adds the refernce table for todays data
                                If customfieldx = "Null" Then
                                    'Build the Delete Request Footer.
                                    BuildXmlTableFooterDelRq("DataExt")
                                Else
                                    BuildXmlTableFooterModRq("DataExt")
                                End If
                                gResponse = gXmlBuilder.NewSendRequest
                                If customfieldx = "Null" Then
                                    'Check the attributes of the delRS Response. 
                                    Call GetAttributesFromDelRs("DataExt")
                                Else
                                    Call GetAttributesFromModRs("DataExt")
                                End If
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customfieldx, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & customfieldx, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(qbListID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(qbListID, gResponse + gResponseQBError))

                            End If
                            'send mod response to quickbooks to update related lookup table.
                        Catch ex As Exception
                            ' An exception on one field is logged, and the remaining fields are
                            ' still processed.
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customfieldx, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & customfieldx, gMyName, False)
                            Continue For
                        End Try
                    Next

                    ' Populate record after the add has completed
                    ' Create a new response from qb for the database 
                    SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, qbListID)
                    Call GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        'if the global variable is true update the database with the AddRs data. 
                        If gRefreshDatabase Then
                            customerList = New List(Of Customer)
                            WalkCustomerQueryRs(customerList, gResponse, False, False, False)
                            'Have to set the UserData
                            customerList.First.UserData = gUserData

                            SendResponseToDatabase(customerList)
                            'Operation Result Change from ADD to Update. 
                            gOperationResult = "Updated"
                            ' Same rule as in AddRecords: the refreshed row is found by the
                            ' QuickBooks ListID, and the unrefreshed row by the database ListID.
                            SetOperationFieldListID(TableNameDB, qbListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else

                            If gSetOperationFieldToResult Then
                                'Operation Result Change from ADD to Update. 
                                gOperationResult = "Updated"
                                SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                            End If
                        End If
                        ' Also records the refresh query's request and response under the
                        ' QuickBooks ListID.
                        gRequestXmlList.Add(Tuple.Create(qbListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(qbListID, gResponse + gResponseQBError))
                    Else
                        ' Exact text match, as in AddRecords; other messages get only the error
                        ' entry.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Customer Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' The Mod itself failed, so the operation field is set to Error regardless of
                    ' gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'If all required fields are not present. Then dont add the request. 

                gRequestXmlList.Add(Tuple.Create(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                ' The response slot holds the validation message; no Mod request was sent.
                gResponseXmlList.Add(Tuple.Create(_tempCustomer.ListID, check))
                glog.LogEntry(gError, "Customer table. ListID: " + _tempCustomer.ListID + ". Error . " & check, gMyName, False)

                'Set the operations field to error.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                End If

                'Create new error in the errorqbd table. 
                NewError(TableNameQB, "ModRecords", check, gIDKEYUpdating)

                'Return a status event. 
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Customer table. ListID:" + _tempCustomer.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes parsed customers with the populate routine for the configured database type. SQL
    ''' Server CE shares the SQL Server path, and any other type writes nothing. Errors are logged,
    ''' not rethrown.
    ''' </summary>
    Public Sub SendResponseToDatabase(ByVal _customerList As List(Of Customer))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_customerList)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SQLServerPopulate(_customerList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_customerList)
                Case DatabaseType.Oracle
                    OracleServerPopulate(_customerList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Customer Response to database. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub

End Class
