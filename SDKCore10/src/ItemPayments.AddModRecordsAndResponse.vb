' Pushes one ItemPayment record from the local database to QuickBooks, either as an add or as a
' modify, then sends each custom field as its own DataExt request. Both methods follow the same
' order: validate with CheckBeforeSend, write header, body and footer into the shared gXmlBuilder,
' send, then parse the response into shared status globals such as gStatusSeverity,
' gStatusMessage, gResponse and gResponseQBError. Every attempt appends a request/response pair
' keyed by ListID to gRequestXmlList and gResponseXmlList. The outcome goes to gOperationResult
' and SetOperationFieldListID, and failures go through NewError and glog without being rethrown.
' After a successful send, the record can be queried again and written back through
' SendResponseToDatabase, which picks the writer for the configured database type.
Imports Enumerations
Imports SDKDB10

Partial Public Class ItemPayments

    ''' <summary>
    ''' _requestID only numbers the main add request. Custom-field requests use their own counter
    ''' starting at 1. No exception leaves this method, because the outer Catch logs and records it.
    ''' </summary>
    Private Sub AddRecords(_tempItemPayment As ItemPayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' gCancel is checked once, on entry, so a cancel raised later does not stop this
            ' record partway through.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim ListID As String = ""
            Dim result As String = ""

            ' An empty string means validation passed. Any other text is the error message, and
            ' the Else branch at the end records it with an empty request and no send.
            result = _tempItemPayment.CheckBeforeSend_AddRq()

            If result = "" Then
                ' The header must come before BuildXml_AddRq and the footer after it, because all
                ' three write into the same gXmlBuilder whose text GetXmlRequest later returns.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty build result (the builder has logged and recorded the error) ends
                ' the method before anything is sent, and the record is marked as a failed add.
                result = _tempItemPayment.BuildXml_AddRq()
                If result <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, result))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                ' NewSendRequest returns the raw response text. GetAttributesFromAddRs then reads
                ' it and sets the status globals that every later test in this method depends on.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' A QuickBooks-side error forces "Error". Otherwise the severity string reported
                ' in the response becomes the operation result as it stands.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The pair is logged before the success test, so failed adds also appear in the
                ' request and response lists.
                gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gResponse))

                ' Counts successful adds only. RecordEvent reports it against gRecordAddCount.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The local row under the ListID the record was sent with is removed. The
                        ' refresh below writes the record back from the copy QuickBooks returns,
                        ' under the ListID QuickBooks assigned.
                        DeleteListRecordFromDB(TableNameDB, _tempItemPayment.ListID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If


                    itemPaymentList = New List(Of ItemPayment)()
                    ' The add response is parsed to get the ListID QuickBooks gave the new record.
                    ' The custom fields and the refresh use this ListID, not
                    ' _tempItemPayment.ListID. If nothing is parsed, First throws and the outer
                    ' Catch handles it.
                    WalkItemPaymentQueryRs(itemPaymentList, gResponse, True, False)
                    ListID = itemPaymentList.First().ListID
                    'Custom Fields
                    CustomFieldsListMaker(_tempItemPayment.CustomField1, _tempItemPayment.CustomField2, _tempItemPayment.CustomField3, _tempItemPayment.CustomField4, _tempItemPayment.CustomField5, _tempItemPayment.CustomField6, _tempItemPayment.CustomField7, _tempItemPayment.CustomField8, _tempItemPayment.CustomField9, _tempItemPayment.CustomField10, _tempItemPayment.CustomField11, _tempItemPayment.CustomField12, _tempItemPayment.CustomField13, _tempItemPayment.CustomField14, _tempItemPayment.CustomField15)
                    ' CustomFieldsListMaker fills gCustomFieldList from the fifteen fields. Each
                    ' entry is sent as its own DataExt request, numbered 1, 2, 3 and so on by this
                    ' counter.
                    Dim customFieldRequestCounter As Integer = 0
                    For Each customField In gCustomFieldList
                        ' A failure on one custom field is logged and the loop goes on to the
                        ' next. The item payment that was already added stays in QuickBooks.
                        Try
                            customFieldRequestCounter += 1
                            BuildXmlTableHeaderModRq("DataExt", customFieldRequestCounter)

                            ' When BuildDataExtAdd returns False, the field is skipped without
                            ' sending. The counter has already advanced, so request numbers can
                            ' have gaps.
                            If BuildDataExtAdd(customField, customFieldRequestCounter, "Item", ListID, "", "", "", "") = False Then Continue For

                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest()
                            GetAttributesFromModRs("DataExt")

                            If gStatusSeverity = "Error" Then
                                NewError("ItemPayment", "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                            End If

                            gRequestXmlList.Add(Tuple.Create(ListID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(ListID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            NewError("ItemPayment", "AddRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                        End Try
                    Next
                    If gRefreshDatabase Then
                        ' QuickBooks' own copy is fetched by the new ListID, stamped with
                        ' gUserData, and written to the database. The operation field is then set
                        ' against that new ListID.
                        SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, ListID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            itemPaymentList = New List(Of ItemPayment)()
                            WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, False)
                            itemPaymentList.First().UserData = gUserData 'local user data 
                            SendResponseToDatabase(itemPaymentList)
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, itemPaymentList.First().ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' A not-found response logs an extra warning before the general error
                            ' entry.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  ItemPayment   Table. " & gStatusMessage, gMyName, False)
                            NewError("ItemPayment", "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh, the operation field is only written when
                        ' gSetOperationFieldToResult is set, and it is written under the original
                        ' ListID.
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                        End If
                    End If
                Else
                    NewError("ItemPayment", "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemPayment. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' An empty request string marks an entry that was never sent because validation
                ' failed.
                gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, result))
                glog.LogEntry(gError, "ItemPayment table. ListID: " & _tempItemPayment.ListID & ". Error . " & result, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                End If
                NewError("ItemPayment", "AddRecords", result, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch e As Exception
            ' This also catches First on an empty parse result. gOperationResult keeps whatever
            ' value it had when the exception was thrown.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & e.Message, gMyName, False)
            NewError("ItemPayment", "AddRecords", e.Message, gIDKEYUpdating)

        End Try


    End Sub

    ''' <summary>
    ''' Follows the same flow as AddRecords, with three differences. The current QuickBooks copy is
    ''' fetched first. The send is repeated when the response code asks for a fresh EditSequence.
    ''' Only custom fields that differ from the fetched copy are sent.
    ''' </summary>
    Private Sub ModRecords(_tempItemPayment As ItemPayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim ListID As String = ""
            Dim result As String = ""
            ' Holds the QuickBooks copy from before the change, for comparing custom fields. If
            ' that query fails, the list stays empty and every custom field with a value is sent.
            Dim TempCustomer As New List(Of ItemPayment)()
            Dim tempList As New List(Of String)()
            result = _tempItemPayment.CheckBeforeSend_ModRq()

            If result = "" Then
                ' This query result fills TempCustomer, the baseline the custom-field comparison
                ' below checks against.
                SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, _tempItemPayment.ListID)
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    WalkItemPaymentQueryRs(TempCustomer, gResponse, False, False)


                End If
                ' Each pass rebuilds the whole request in gXmlBuilder. The loop repeats as long as
                ' each response carries status code 3200.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty build result (the builder has logged and recorded the error)
                    ' ends the method before anything is sent, and the record is marked as a
                    ' failed modify.
                    result = _tempItemPayment.BuildXml_ModRq()
                    If result <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, result))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then Exit Do 'Resending only if the record failed because of a LastEditTime problem
                    Dim TempItem As New List(Of ItemPayment)()
                    ' The EditSequence from the rejected response is copied onto the record, so
                    ' the next pass sends the current value.
                    WalkItemPaymentQueryRs(TempItem, gResponse, False, True)
                    _tempItemPayment.EditSequence = TempItem.First().EditSequence
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    itemPaymentList = New List(Of ItemPayment)()
                    WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, True)
                    ListID = itemPaymentList.First().ListID
                    'Custom Fields
                    CustomFieldsListMaker(_tempItemPayment.CustomField1, _tempItemPayment.CustomField2, _tempItemPayment.CustomField3, _tempItemPayment.CustomField4, _tempItemPayment.CustomField5, _tempItemPayment.CustomField6, _tempItemPayment.CustomField7, _tempItemPayment.CustomField8, _tempItemPayment.CustomField9, _tempItemPayment.CustomField10, _tempItemPayment.CustomField11, _tempItemPayment.CustomField12, _tempItemPayment.CustomField13, _tempItemPayment.CustomField14, _tempItemPayment.CustomField15)
                    Dim customFieldRequestCounter As Integer = 0
                    ' tempList starts as the no-argument copier result. When the prior copy was
                    ' fetched, it is replaced with that copy's fifteen fields, in the same order
                    ' as gCustomFieldList.
                    tempList = CustomFieldsListCopier()
                    If TempCustomer.Count > 0 Then tempList = CustomFieldsListCopier(TempCustomer.First().CustomField1, TempCustomer.First().CustomField2, TempCustomer.First().CustomField3, TempCustomer.First().CustomField4, TempCustomer.First().CustomField5, TempCustomer.First().CustomField6, TempCustomer.First().CustomField7, TempCustomer.First().CustomField8, TempCustomer.First().CustomField9, TempCustomer.First().CustomField10, TempCustomer.First().CustomField11, TempCustomer.First().CustomField12, TempCustomer.First().CustomField13, TempCustomer.First().CustomField14, TempCustomer.First().CustomField15)

                    For Each customField In gCustomFieldList
                        ' The saved start value lets the Catch set the counter to start + 1,
                        ' wherever the exception happened, so the index stays aligned with the
                        ' next field.
                        Dim customFieldStartCounter As Integer = customFieldRequestCounter
                        Try
                            ' The counter, taken before it is incremented, indexes the old values.
                            ' For example, the third field is compared with tempList(2): if they
                            ' are equal it is skipped and the counter becomes 3.
                            If customField = tempList(customFieldRequestCounter) Then
                                customFieldRequestCounter += 1
                                Continue For
                            Else
                                customFieldRequestCounter += 1

                                ' A value of "Null" sends a delete for that field, and any other
                                ' changed value sends a modify. The header, footer and response
                                ' parser below are all chosen by the same test, so they always
                                ' match.
                                If customField = "Null" Then BuildXmlTableHeaderDelRq("DataExt", customFieldRequestCounter) Else BuildXmlTableHeaderModRq("DataExt", customFieldRequestCounter)

                                ' A False result skips the field after the counter has already
                                ' moved, so alignment with tempList is kept.
                                If BuildDataExtMod(customField, customFieldRequestCounter, "Item", ListID, "", "", "", "") = False Then Continue For

                                If customField = "Null" Then BuildXmlTableFooterDelRq("DataExt") Else BuildXmlTableFooterModRq("DataExt")

                                gResponse = gXmlBuilder.NewSendRequest()

                                If customField = "Null" Then GetAttributesFromDelRs("DataExt") Else GetAttributesFromModRs("DataExt")

                                If gStatusSeverity = "Error" Then
                                    NewError("ItemPayment", "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                                End If

                                gRequestXmlList.Add(Tuple.Create(ListID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(ListID, gResponse & gResponseQBError))
                            End If


                        Catch ex As Exception
                            NewError("ItemPayment", "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                            customFieldRequestCounter = customFieldStartCounter + 1
                        End Try
                    Next
                    ' Unlike the add, the re-query always runs. Only the database write below
                    ' depends on gRefreshDatabase.
                    SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, ListID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        If gRefreshDatabase Then
                            itemPaymentList = New List(Of ItemPayment)()
                            WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, False)
                            itemPaymentList.First().UserData = gUserData 'local user data 
                            SendResponseToDatabase(itemPaymentList)
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                            End If
                        End If
                        ' The request and response logged here are the refresh query's, not the
                        ' modify's.
                        gRequestXmlList.Add(Tuple.Create(ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(ListID, gResponse & gResponseQBError))
                    Else
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database ItemPayment Table. " & gStatusMessage, gMyName, False)
                        NewError("ItemPayment", "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    NewError("ItemPayment", "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else

                ' An empty request string marks a modify that was never sent because validation
                ' failed.
                gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, result))
                glog.LogEntry(gError, "ItemPayment table. ListID: " & _tempItemPayment.ListID & ". Error . " & result, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                End If
                NewError("ItemPayment", "ModRecords", result, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch e As Exception
            ' As in AddRecords, nothing is rethrown, and gOperationResult keeps whatever value it
            ' had when the exception was thrown.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemPayment table. " & e.Message, gMyName, False)
            NewError("ItemPayment", "ModRecords", e.Message, gIDKEYUpdating)

        End Try


    End Sub

    ''' <summary>
    ''' Writes the returned records through the writer for the configured database type. Azure
    ''' uses the same writer as SQL Server.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemPaymentList As List(Of ItemPayment))
        Try
            ' There is no Case Else, so any other DbType writes nothing and logs nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access : AccessPopulate(_itemPaymentList)
                Case DatabaseType.SQLServer : SQLServerPopulate(_itemPaymentList)
                Case DatabaseType.Azure : SQLServerPopulate(_itemPaymentList)
                Case DatabaseType.MySQL : MySQLServerPopulate(_itemPaymentList)
                Case DatabaseType.Oracle : OraclePopulate(_itemPaymentList)
            End Select
        Catch e As Exception
            ' The exception is only logged. Because it does not propagate, the callers still go on
            ' to mark the record as Added or Updated after a failed write.
            glog.LogEntry(gError, "Error Sending ItemPayment Response to database. " & e.Message, gMyName, False)
        End Try
    End Sub
End Class
