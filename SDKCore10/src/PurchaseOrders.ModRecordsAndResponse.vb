Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Imports Oracle.ManagedDataAccess.Client

Partial Public Class PurchaseOrders

#Region "Global Variables"
    'Class

#End Region

#Region "Constants"
#End Region

#Region "Delegates"
#End Region

#Region "ModRecords"

    ' ModRecords ******************************************************************
    ' Sends a modified purchase order record to quickbooks
    '   _tempPurchaseOrder - This object will contain information from the database
    '   _requestID - This is the request ID for the xml request builder
    ' *****************************************************************************
    Private Sub ModRecords(_tempPurchaseOrder As PurchaseOrder, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only here; once past this point the record is processed to
            ' the end.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _tempTxnID As String = ""
            Dim _builderError As String = ""
            Dim _customFieldCount As Integer = 0
            Dim _tempPurchaseOrderList As New List(Of PurchaseOrder)

            Dim tempPurchaseOrderLineRetList As New List(Of PurchaseOrderLineRet)
            Dim tempStringList As New List(Of String)

            'This loads the section that modifies a record from quickbooks and returns the Error if so
            _builderError = _tempPurchaseOrder.CheckBeforeSend_ModRq()

            ' An empty string from the check means the record can be built.
            If _builderError = "" Then

                SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, _tempPurchaseOrder.TxnID)
                GetAttributes(TableNameQB)

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    WalkPurchaseOrderQueryRs(_tempPurchaseOrderList, gResponse, False, False)

                    ' The outer loop walks the lines QuickBooks returned, so kept database lines
                    ' follow QuickBooks order. A database line whose TxnLineID is not found here
                    ' and is not "-1" is left out of the lines sent in the mod request.
                    For Each tempPurchaseOrderLineRet As PurchaseOrderLineRet In _tempPurchaseOrderList.First.purchaseOrderLineRetList
                        For Each tempDatabasePurchaseOrderLineRet As PurchaseOrderLineRet In _tempPurchaseOrder.purchaseOrderLineRetList
                            If tempPurchaseOrderLineRet.TxnLineID = tempDatabasePurchaseOrderLineRet.TxnLineID Then
                                tempPurchaseOrderLineRetList.Add(tempDatabasePurchaseOrderLineRet)
                            End If
                        Next
                    Next

                    ' New lines, marked with TxnLineID "-1", go after all kept lines. The index
                    ' match that later gives them their real TxnLineID depends on this order.
                    For Each tempDatabasePurchaseOrderLineRet As PurchaseOrderLineRet In _tempPurchaseOrder.purchaseOrderLineRetList
                        If tempDatabasePurchaseOrderLineRet.TxnLineID = "-1" Then
                            tempPurchaseOrderLineRetList.Add(tempDatabasePurchaseOrderLineRet)
                        End If

                        If tempDatabasePurchaseOrderLineRet.CustomFieldsHaveData() Then
                            _customFieldCount += 1
                        End If
                    Next

                    ' The lines are replaced only when the query succeeded; otherwise they are
                    ' sent as read from the database.
                    _tempPurchaseOrder.purchaseOrderLineRetList = tempPurchaseOrderLineRetList
                End If

                ' Each pass builds header, body and footer again, so a retry sends the whole
                ' request with the new EditSequence.
                While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    'This loads the section that modifies a record from quickbooks and returns the Error if so
                    _builderError = _tempPurchaseOrder.BuildXml_ModRq()

                    'If builder error is blank then it will load the xml otherwise it will return the builderError
                    If _builderError = "" Then

                        BuildXmlTableFooterModRq(TableNameQB)

                        'This sends the created xml to the SendRequest Function
                        gResponse = gXmlBuilder.NewSendRequest

                        GetAttributesFromModRs(TableNameQB)

                    Else
                        ' The builder has logged and recorded its error. The row is marked like a
                        ' failed mod, and the builder's message is stored as the response.
                        gRequestXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, _builderError))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If


                    'This function parses gResponse and either changes EditSequence or returns "Tablename DataImportError"
                    If gStatusCode = "3200" Then
                        Dim TxnReturn As New List(Of PurchaseOrder)
                        WalkPurchaseOrderQueryRs(TxnReturn, gResponse, False, True)
                        _tempPurchaseOrder.EditSequence = TxnReturn.First.EditSequence
                        'Dont need build request to Qb because it will return an error saying its stale and just grab the new one
                    Else
                        Exit While
                    End If
                End While

                'Takes the status code and puts it into the operation field for the table
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Sends query request and response to xmlList for user to view
                gRequestXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, gResponse))

                'After a successful record add, the purchaseorder list is updated to the database.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    ' Counted only when the mod succeeded, before RecordEvent reports it.
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    purchaseOrderList = New List(Of PurchaseOrder)
                    ' The last argument True parses the mod response. _tempTxnID comes from it and
                    ' is used for every later request on this order.
                    WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, True)

                    _tempTxnID = purchaseOrderList.First.TxnID

                    'Makes list for parsing
                    CustomFieldsListMaker(_tempPurchaseOrder.CustomField1, _tempPurchaseOrder.CustomField2, _tempPurchaseOrder.CustomField3, _tempPurchaseOrder.CustomField4,
                                          _tempPurchaseOrder.CustomField5, _tempPurchaseOrder.CustomField6, _tempPurchaseOrder.CustomField7, _tempPurchaseOrder.CustomField8,
                                          _tempPurchaseOrder.CustomField9, _tempPurchaseOrder.CustomField10, _tempPurchaseOrder.CustomField11, _tempPurchaseOrder.CustomField12,
                                          _tempPurchaseOrder.CustomField13, _tempPurchaseOrder.CustomField14, _tempPurchaseOrder.CustomField15)

                    Dim _customFieldCounter As Integer = 0 'Adds to this variable after each custom field

                    'Temp string list to hold what is in the database
                    tempStringList = New List(Of String)
                    tempStringList = CustomFieldsListCopier(_tempPurchaseOrderList.First.CustomField1, _tempPurchaseOrderList.First.CustomField2, _tempPurchaseOrderList.First.CustomField3, _tempPurchaseOrderList.First.CustomField4,
                                                           _tempPurchaseOrderList.First.CustomField5, _tempPurchaseOrderList.First.CustomField6, _tempPurchaseOrderList.First.CustomField7, _tempPurchaseOrderList.First.CustomField8,
                                                           _tempPurchaseOrderList.First.CustomField9, _tempPurchaseOrderList.First.CustomField10, _tempPurchaseOrderList.First.CustomField11, _tempPurchaseOrderList.First.CustomField12,
                                                           _tempPurchaseOrderList.First.CustomField13, _tempPurchaseOrderList.First.CustomField14, _tempPurchaseOrderList.First.CustomField15)

                    'Loop that adds and modifies custom fields
                    For Each tempString As String In gCustomFieldList
                        Dim fieldStartCounter As Integer = _customFieldCounter

                        Try
                            ' Order-level fields are compared by position: entry n of
                            ' gCustomFieldList against entry n of the values read from QuickBooks
                            ' before the mod. Equal values send nothing.
                            If tempString = tempStringList(_customFieldCounter) Then
                                _customFieldCounter += 1
                                Continue For
                            End If

                            'Adds custom field to database responseXmlList
                            _customFieldCounter += 1

                            'Builds a DataExtDelRq if the list item from database is null
                            If tempString = "Null" Then
                                BuildXmlTableHeaderDelRq("DataExt", _customFieldCounter)
                            Else
                                'Builds a Mod Xml Table Header with a qbTableName of DataExt so it can loop through and create multiple DataExt mods with a "_customFieldCounter"
                                'which is a variable used to loop through the DataExtMod as many times as necessary.
                                BuildXmlTableHeaderModRq("DataExt", _customFieldCounter)
                            End If

                            'Passes "" for Owner ID and the TableNameQB
                            'Builds Mod Request in section above then is sent everything at the end
                            If BuildDataExtMod(tempString, _customFieldCounter, "", "", "", TableNameQB, _tempTxnID, "") Then

                                If tempString = "Null" Then
                                    'builds a DataExtDelRq if the list item from database is null
                                    BuildXmlTableFooterDelRq("DataExt")
                                Else
                                    BuildXmlTableFooterModRq("DataExt")
                                End If

                                'Sends request and recieves response for custom field
                                gResponse = gXmlBuilder.NewSendRequest()
                                If tempString = "Null" Then
                                    GetAttributesFromDelRs("DataExt")
                                Else
                                    GetAttributesFromModRs("DataExt")
                                End If

                                'Check Error
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & tempString, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & tempString, gMyName, False)
                                End If

                                'Sends request and response to xmlList for user to view
                                gRequestXmlList.Add(Tuple.Create(_tempTxnID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(_tempTxnID, gResponse & gResponseQBError))
                            End If

                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & tempString, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & tempString, gMyName, False)
                            _customFieldCounter = fieldStartCounter + 1
                        End Try

                    Next

                    'Updates lines to database
                    SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, _tempTxnID)
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        purchaseOrderList = New List(Of PurchaseOrder)
                        WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)

                        Dim tempInteger As Integer = -1
                        Dim isUpdatingCustomFields As Boolean = False
                        Dim newLineEntry As Boolean = False

                        'Adds purchase order line rets like customfields
                        If purchaseOrderList.Count > 0 Then
                            Dim tempCounter As Integer = 0
                            For Each tempPurchaseOrderLineRet As PurchaseOrderLineRet In tempPurchaseOrderLineRetList
                                If tempPurchaseOrderLineRet.TxnLineID = "-1" Then
                                    newLineEntry = True

                                    ' New lines take the TxnLineID at the same index in the
                                    ' re-read order. This works because the lines sent were the
                                    ' kept lines in QuickBooks order followed by the "-1" lines.
                                    ' For example, with two kept lines and one new line, the new
                                    ' line sits at index 2 and gets the third TxnLineID returned.
                                    tempPurchaseOrderLineRet.TxnLineID = purchaseOrderList.First.purchaseOrderLineRetList(tempCounter).TxnLineID
                                Else
                                    newLineEntry = False
                                End If
                                tempCounter += 1

                                'Makes list for parsing
                                CustomFieldsListMaker(tempPurchaseOrderLineRet.CustomField1, tempPurchaseOrderLineRet.CustomField2, tempPurchaseOrderLineRet.CustomField3, tempPurchaseOrderLineRet.CustomField4,
                                                      tempPurchaseOrderLineRet.CustomField5, tempPurchaseOrderLineRet.CustomField6, tempPurchaseOrderLineRet.CustomField7, tempPurchaseOrderLineRet.CustomField8,
                                                      tempPurchaseOrderLineRet.CustomField9, tempPurchaseOrderLineRet.CustomField10, tempPurchaseOrderLineRet.CustomField11, tempPurchaseOrderLineRet.CustomField12,
                                                      tempPurchaseOrderLineRet.CustomField13, tempPurchaseOrderLineRet.CustomField14, tempPurchaseOrderLineRet.CustomField15)

                                'Temp string list passed to the copier
                                tempStringList = New List(Of String)

                                ' tempStringList stays empty for new lines, which never reach the
                                ' positional lookup. It also stays empty for an existing line with
                                ' no matching TxnLineID in the response; the lookup then throws
                                ' for each field and lands in the Catch.
                                If newLineEntry = False Then
                                    For Each tempPurchaseOrderLineRetResponse As PurchaseOrderLineRet In purchaseOrderList.First.purchaseOrderLineRetList
                                        If tempPurchaseOrderLineRetResponse.TxnLineID = tempPurchaseOrderLineRet.TxnLineID Then
                                            tempStringList = CustomFieldsListCopier(tempPurchaseOrderLineRetResponse.CustomField1, tempPurchaseOrderLineRetResponse.CustomField2, tempPurchaseOrderLineRetResponse.CustomField3, tempPurchaseOrderLineRetResponse.CustomField4,
                                                                                  tempPurchaseOrderLineRetResponse.CustomField5, tempPurchaseOrderLineRetResponse.CustomField6, tempPurchaseOrderLineRetResponse.CustomField7, tempPurchaseOrderLineRetResponse.CustomField8,
                                                                                  tempPurchaseOrderLineRetResponse.CustomField9, tempPurchaseOrderLineRetResponse.CustomField10, tempPurchaseOrderLineRetResponse.CustomField11, tempPurchaseOrderLineRetResponse.CustomField12,
                                                                                  tempPurchaseOrderLineRetResponse.CustomField13, tempPurchaseOrderLineRetResponse.CustomField14, tempPurchaseOrderLineRetResponse.CustomField15)
                                        End If
                                    Next
                                End If

                                ' The position restarts for each line. It is raised before a
                                ' request is built, so the first field goes out numbered 1.
                                _customFieldCounter = 0

                                'This seperate loop will now add modify delete the customfields that have been updated.
                                For Each tempString As String In gCustomFieldList
                                    Dim lineFieldStartCounter As Integer = _customFieldCounter
                                    Try

                                        'This will skip posting the custom field if it is null.
                                        If newLineEntry And tempString = "Null" Then
                                            _customFieldCounter += 1
                                            Continue For
                                        End If

                                        'Sends a delete request to the database for custom fields that have been deleted in the quickbooks response.
                                        If newLineEntry And tempString <> "Null" Then
                                            'nothing happens here the else-if statement prevents custom fields from deleting.
                                            'this prevents a bug on old quickbooks sdk versions that deletes the entire transaction instead of the custom field.

                                            _customFieldCounter += 1
                                        ElseIf tempString = tempStringList(_customFieldCounter) Then
                                            _customFieldCounter += 1
                                            Continue For
                                        Else
                                            isUpdatingCustomFields = True
                                            'Adds custom field to database responseXmlList
                                            _customFieldCounter += 1

                                            'Builds a Del Xml Table Header with a qbTableName of DataExt so it can loop through and create multiple DataExt deletes with a "_customFieldCounter" as well
                                            BuildXmlTableHeaderDelRq("DataExt", _customFieldCounter)

                                            'Passes "" for Owner ID and the TableNameQB
                                            'Builds Mod Request in section above then is sent everything at the end
                                            If Not BuildDataExtMod("Null", _customFieldCounter, "", "", "", TableNameQB, _tempTxnID, tempPurchaseOrderLineRet.TxnLineID) Then
                                                Continue For
                                            End If

                                            'builds a DataExtDelRq if the list item from database is null
                                            BuildXmlTableFooterDelRq("DataExt")

                                            'Sends request and recieves response for custom field
                                            gResponse = gXmlBuilder.NewSendRequest()
                                            GetAttributesFromDelRs("DataExt")

                                            'Check Error
                                            If gStatusSeverity = "Error" Then
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & tempPurchaseOrderLineRet.TxnLineID & " Value: " & tempString, gIDKEYUpdating)
                                                glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". TxnLineID: " & tempPurchaseOrderLineRet.TxnLineID & ". Custom Field: " & tempString, gMyName, False)
                                            End If

                                            'Sends request and response to xmlList for user to view
                                            gRequestXmlList.Add(Tuple.Create(_tempTxnID, gXmlBuilder.GetXmlRequest))
                                            gResponseXmlList.Add(Tuple.Create(_tempTxnID, gResponse & gResponseQBError))

                                            If tempString = "Null" Then
                                                Continue For
                                            End If
                                        End If

                                        'Does regular modifies.
                                        If tempString = "Null" Then
                                            'builds a DataExtDelRq if the list item from database is null
                                            BuildXmlTableHeaderDelRq("DataExt", _customFieldCounter)
                                        Else
                                            'Builds a Mod Xml Table Header with a qbTableName of DataExt so it can loop through and create multiple DataExt mods with a "_customFieldCounter"
                                            'which is a variable used to loop through the DataExtMod as many times as necessary.
                                            BuildXmlTableHeaderModRq("DataExt", _customFieldCounter)
                                        End If

                                        'Passes "" for Owner ID and the TableNameQB
                                        'Builds Mod Request in section above then is sent everything at the end
                                        If BuildDataExtMod(tempString, _customFieldCounter, "", "", "", TableNameQB, _tempTxnID, tempPurchaseOrderLineRet.TxnLineID) Then

                                            If tempString = "Null" Then
                                                'builds a DataExtDelRq if the list item from database is null
                                                BuildXmlTableFooterDelRq("DataExt")
                                            Else
                                                BuildXmlTableFooterModRq("DataExt")
                                            End If

                                            'Sends request and recieves response for custom field
                                            gResponse = gXmlBuilder.NewSendRequest()
                                            If tempString = "Null" Then
                                                GetAttributesFromDelRs("DataExt")
                                            Else
                                                GetAttributesFromModRs("DataExt")
                                            End If

                                            'Check Error
                                            If gStatusSeverity = "Error" Then
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & tempPurchaseOrderLineRet.TxnLineID & " Value: " & tempString, gIDKEYUpdating)
                                                glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". TxnLineID: " & tempPurchaseOrderLineRet.TxnLineID & ". Custom Field: " & tempString, gMyName, False)
                                            End If

                                            'Sends request and response to xmlList for user to view
                                            gRequestXmlList.Add(Tuple.Create(_tempTxnID, gXmlBuilder.GetXmlRequest))
                                            gResponseXmlList.Add(Tuple.Create(_tempTxnID, gResponse & gResponseQBError))
                                        End If

                                    Catch ex As Exception
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & tempString, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". TxnLineID: " & tempPurchaseOrderLineRet.TxnLineID & ". Custom Field: " & tempString, gMyName, False)
                                        _customFieldCounter = lineFieldStartCounter + 1

                                    End Try
                                Next

                            Next

                        End If

                        If gRefreshDatabase Then
                            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, _tempTxnID)
                            GetAttributes(TableNameQB)

                            'Update userdata into first item of list
                            purchaseOrderList = New List(Of PurchaseOrder)
                            WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)

                            ' UserData is set on the first order only.
                            purchaseOrderList.First.UserData = gUserData

                            'Updates keys to table key memory
                            For Each tempPurchaseOrder As PurchaseOrder In purchaseOrderList
                                For Each tempPurchaseOrderLineRet As PurchaseOrderLineRet In tempPurchaseOrder.purchaseOrderLineRetList

                                    ' Keeps gTxnLineItemIDKEY free of duplicate item ListIDs.
                                    If Not gTxnLineItemIDKEY.Contains(tempPurchaseOrderLineRet.ItemRef_ListID) Then
                                        gTxnLineItemIDKEY.Add(tempPurchaseOrderLineRet.ItemRef_ListID)
                                    End If

                                Next
                            Next

                            SendResponseToDatabase(purchaseOrderList)
                            ' Set to "Updated" after the write-back whatever the custom field
                            ' requests returned. SendResponseToDatabase logs its own failures
                            ' instead of throwing.
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempTxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without a refresh, the operation field is written only when
                            ' gSetOperationFieldToResult is set, and it uses the TxnID read from
                            ' the database.
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                            End If
                        End If

                        'Sends request and response to xmlList for user to view
                        gRequestXmlList.Add(Tuple.Create(_tempTxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempTxnID, gResponse & gResponseQBError))
                    Else
                        ' This message adds a warning, but the error below is logged in every
                        ' case.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database PurchaseOrder Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If

                Else
                    ' A failed mod always writes "Error" to the operation field. A builder error
                    ' does so only when gSetOperationFieldToResult is set.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage, gMyName, False)

                    'Takes the status code and puts it into the operation field for the table
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else 'Builder error
                gRequestXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest))
                ' The response slot holds the builder error text in place of a QuickBooks
                ' response.
                gResponseXmlList.Add(Tuple.Create(_tempPurchaseOrder.TxnID, _builderError))
                glog.LogEntry(gError, "PurchaseOrder table. TxnID: " & _tempPurchaseOrder.TxnID & ". Error . " & _builderError, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                End If

                NewError(TableNameQB, "ModRecords", _builderError, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Any exception ends this record here; it is logged and recorded, not rethrown.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub 'End ModRecords

#End Region

#Region "Database Functions"

    ''' <summary>
    ''' This will send the TxnID and any other customfields to the database object that belongs to the _tempPurchaseOrderList
    ''' </summary>
    ''' <param name="_purchaseOrderList"></param>
    Public Sub SendResponseToDatabase(_purchaseOrderList As List(Of PurchaseOrder))
        Try

            ' SQLServer and Azure share the SQL Server writer; any other DbType writes nothing.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_purchaseOrderList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_purchaseOrderList)
            End Select

        Catch ex As Exception
            ' Errors are only logged, so the caller carries on as if the write succeeded.
            glog.LogEntry(gError, "Error Sending PurchaseOrder Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

#End Region

End Class
