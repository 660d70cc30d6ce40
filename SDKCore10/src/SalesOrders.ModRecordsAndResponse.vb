' Pushes one locally edited sales order back to QuickBooks, then reconciles its header and line
' custom fields and, optionally, the local database copy. ModRecords validates the order and
' queries the current record to reorder its lines. It sends the modify request, resending with a
' fresh EditSequence whenever status 3200 comes back. It then issues one DataExt delete or modify
' request for each custom-field slot whose value differs from what the service holds. Outcome
' flows through shared module state: gResponse, gStatusSeverity, gStatusMessage and
' gOperationResult are tested right after each send and parse call, so each check depends on the
' call just before it. Most sent requests and their replies are appended to the global request and
' response lists keyed by TxnID, and SendResponseToDatabase writes a refreshed copy through the
' provider for the configured database type.
Imports Enumerations
Imports SDKDB10
Imports System.Data.OleDb
Imports LSEmailNotification
Imports System.Net.Mail
Imports IxlaTra
Imports LSSchedulerServerController
Imports SDKCore10.Module_SDKCore

Partial Public Class SalesOrders



    ''' <summary>
    ''' _requestID is passed only to the modify request header. An exception not caught by one of
    ''' the inner per-field handlers ends the method in the outer Catch.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempSalesOrder As SalesOrder, ByVal _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only here, before anything is sent; once past this point the
            ' whole modify and custom-field sequence runs to its end.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim TxnID As String = ""
            Dim errortext As String = ""

            Dim customcount As Integer = 0
            Dim ModRecordsList As List(Of SalesOrder) = New List(Of SalesOrder)
            Dim SalesOrderLineRetList As List(Of SalesOrderLineRet) = New List(Of SalesOrderLineRet)
            Dim customFieldStringListTemp As List(Of String) = New List(Of String)

            ' An empty string means the order passed the pre-send checks. Any other text is the
            ' error reported in the final Else branch, where nothing is sent to the service.
            errortext = _tempSalesOrder.CheckBeforeSend_ModRq()

            'Add data from database
            If errortext = "" Then

                'Get first call to set pre data to call in local custom field list and local line custom field list.
                SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, _tempSalesOrder.TxnID)
                ' The test below relies on the status and reply left by this query of the order's
                ' current TxnID.
                GetAttributes(TableNameQB)

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' The current service record becomes ModRecordsList.First. Its line order and
                    ' its custom-field values are the baseline that the local edits are compared
                    ' against.
                    WalkSalesOrderQueryRs(ModRecordsList, gResponse, False, False)

                    ' Rebuilds the line list in the service's order: for each line the service
                    ' holds, every local line with the same TxnLineID is appended. Example:
                    ' service lines B, A and local lines A, B, X give B, A; X is dropped here and
                    ' comes back only if its TxnLineID is -1.
                    For Each SalesOrderLineRet1 In ModRecordsList.First.salesOrderLineRetList

                        For Each SalesOrderLineRet2 In _tempSalesOrder.salesOrderLineRetList

                            If SalesOrderLineRet1.TxnLineID = SalesOrderLineRet2.TxnLineID Then
                                SalesOrderLineRetList.Add(SalesOrderLineRet2)
                            End If

                        Next

                    Next

                    ' Local lines marked -1 are new and go after the existing ones. The line
                    ' custom-field pass later maps them by position onto the refreshed record's
                    ' lines, so their place at the end matters.
                    For Each SalesOrderLineRet1 In _tempSalesOrder.salesOrderLineRetList

                        If SalesOrderLineRet1.TxnLineID = "-1" Then
                            SalesOrderLineRetList.Add(SalesOrderLineRet1)
                        End If

                        If SalesOrderLineRet1.CustomFieldsHaveData = True Then
                            customcount = customcount + 1
                        End If

                    Next

                    ' Both names now refer to the same List object, so TxnLineIDs filled in later
                    ' for new lines also appear on the order. If the query above failed, this
                    ' block is skipped, the order keeps its own lines, and SalesOrderLineRetList
                    ' stays empty, so no line custom fields are sent.
                    _tempSalesOrder.salesOrderLineRetList = SalesOrderLineRetList

                End If

                'Send data from database
                Do
                    ' Each pass rebuilds the whole request from the current order, so an
                    ' EditSequence picked up below is sent on the next attempt. The loop ends on
                    ' any status other than 3200.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from building the request (BuildXml_ModRq has logged and
                    ' recorded the error) marks the row as a failed modify and ends the method.
                    errortext = _tempSalesOrder.BuildXml_ModRq()
                    If errortext <> "" Then
                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, errortext))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()

                    GetAttributesFromModRs(TableNameQB)

                    ' On 3200 the EditSequence from the reply is copied onto the order and the
                    ' request is built and sent again.
                    If gStatusCode = "3200" Then
                        Dim tempSalesOrder1 As List(Of SalesOrder) = New List(Of SalesOrder)
                        WalkSalesOrderQueryRs(tempSalesOrder1, gResponse, False, True)
                        _tempSalesOrder.EditSequence = tempSalesOrder1.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Only the final attempt of the retry loop is recorded. The record counter rises
                ' only when the modify succeeded.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gResponse))

                ' Success path: the row is marked Updating first and moves to Updated only after
                ' the custom fields and the optional refresh. If the re-query below fails, or an
                ' exception escapes, the row stays at Updating.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gOperationResult = "Updating"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)

                    GlobalVariable.gRecordUpdated = GlobalVariable.gRecordUpdated + 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)

                    salesOrderList = New List(Of SalesOrder)
                    WalkSalesOrderQueryRs(salesOrderList, gResponse, False, True)

                    ' This TxnID, taken from the modify reply, is used by every following DataExt
                    ' request and query.
                    TxnID = salesOrderList.First.TxnID


                    'MODCustomFields
                    '=========================================================
                    CustomFieldsListMaker(_tempSalesOrder.CustomField1, _tempSalesOrder.CustomField2, _tempSalesOrder.CustomField3, _tempSalesOrder.CustomField4, _tempSalesOrder.CustomField5, _tempSalesOrder.CustomField6, _tempSalesOrder.CustomField7, _tempSalesOrder.CustomField8, _tempSalesOrder.CustomField9, _tempSalesOrder.CustomField10, _tempSalesOrder.CustomField11, _tempSalesOrder.CustomField12, _tempSalesOrder.CustomField13, _tempSalesOrder.CustomField14, _tempSalesOrder.CustomField15)

                    ' countMOD is both the index into the service's values and, after its
                    ' increment, the 1-based number passed to each DataExt request header and
                    ' builder.
                    Dim countMOD As Integer = 0
                    Dim customFieldStringList1 As List(Of String) = New List(Of String)

                    ' When the first query brought nothing, the modify reply stands in for it.
                    If ModRecordsList.Count = 0 Then ModRecordsList.Add(salesOrderList.First)
                    ' customFieldStringList1 holds the values the service had before the modify.
                    ' It is compared slot by slot with gCustomFieldList, which is walked right
                    ' after CustomFieldsListMaker has received the order's local values.
                    customFieldStringList1 = CustomFieldsListCopier(ModRecordsList.First.CustomField1, ModRecordsList.First.CustomField2, ModRecordsList.First.CustomField3, ModRecordsList.First.CustomField4, ModRecordsList.First.CustomField5, ModRecordsList.First.CustomField6, ModRecordsList.First.CustomField7, ModRecordsList.First.CustomField8, ModRecordsList.First.CustomField9, ModRecordsList.First.CustomField10, ModRecordsList.First.CustomField11, ModRecordsList.First.CustomField12, ModRecordsList.First.CustomField13, ModRecordsList.First.CustomField14, ModRecordsList.First.CustomField15)

                    ' Example: local A, Null, C against service A, B, C. Slot 1 matches and is
                    ' skipped. Slot 2 differs and is Null, so a delete request numbered 2 is sent.
                    ' Slot 3 matches. Only differing slots produce a request.
                    For Each level In gCustomFieldList
                        Dim countMODBefore As Integer = countMOD

                        Try

                            'match
                            If level = customFieldStringList1.Item(countMOD) Then
                                countMOD = countMOD + 1
                            Else
                                'mod

                                countMOD = countMOD + 1
                                ' The literal Null marks a field to be removed, so it gets a
                                ' delete request instead of a modify.
                                If level = "Null" Then
                                    BuildXmlTableHeaderDelRq("DataExt", countMOD)
                                Else
                                    BuildXmlTableHeaderModRq("DataExt", countMOD)
                                End If

                                ' When BuildDataExtMod returns False nothing is sent for this
                                ' slot, but countMOD has already advanced, so later slots keep
                                ' their numbers.
                                If (BuildDataExtMod(level, countMOD, "", "", "", TableNameQB, TxnID, "") = False) Then
                                Else
                                    '=========================================================
                                    If level = "Null" Then
                                        BuildXmlTableFooterDelRq("DataExt")
                                    Else
                                        BuildXmlTableFooterModRq("DataExt")
                                    End If


                                    gResponse = gXmlBuilder.NewSendRequest()
                                    If level = "Null" Then
                                        GetAttributesFromDelRs("DataExt")
                                    Else
                                        GetAttributesFromModRs("DataExt")
                                    End If

                                    ' A failed custom field is logged and recorded as an error,
                                    ' but it does not stop the remaining slots or change the
                                    ' operation result.
                                    If gStatusSeverity = "Error" Then
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & level, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage & ". Custom Field: " & level, gMyName, False)
                                    End If

                                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(TxnID, gXmlBuilder.GetXmlRequest))
                                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(TxnID, gResponse & gResponseQBError))
                                End If
                            End If


                        Catch ex As Exception
                            ' Advance the counter once from where this field started, so the
                            ' fields after a failed one keep their slot numbers.
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & level, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & ex.Message & ". Custom Field: " & level, gMyName, False)

                            countMOD = countMODBefore + 1
                        End Try

                    Next
                    ' A fresh query is needed because new lines only get real TxnLineIDs after the
                    ' modify. The line pass below reads those IDs, and the current line values,
                    ' from this reply.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, TxnID)
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        salesOrderList = New List(Of SalesOrder)
                        WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)

                        'Line custom fields
                        '==========================================================================================================================================================================================================
                        'The Varno variable (which is incremented for each new data extension) must stay the same for each line customer custom field in the request:

                        Dim r As Integer = -1
                        Dim changeOfTxnLineID As Boolean = False
                        Dim addNewTxnLineID As Boolean = False


                        ' When the re-query yields no record, line custom fields are skipped, but
                        ' the refresh step below still runs.
                        If salesOrderList.Count > 0 Then
                            Dim count1 As Integer = 0
                            ' count1 is the line's position in SalesOrderLineRetList and is
                            ' matched by position against the refreshed record's lines. With local
                            ' lines B, A and one new line, the new line takes the ID of the third
                            ' line in the reply.
                            For Each lineRet In SalesOrderLineRetList

                                If lineRet.TxnLineID = "-1" Then
                                    addNewTxnLineID = True
                                    ' Writing the real ID into lineRet replaces the -1 marker, so
                                    ' the DataExt requests for this line target the line just
                                    ' created.
                                    lineRet.TxnLineID = salesOrderList.First.salesOrderLineRetList.Item(count1).TxnLineID
                                Else
                                    addNewTxnLineID = False

                                End If

                                count1 = count1 + 1


                                CustomFieldsListMaker(lineRet.CustomField1, lineRet.CustomField2, lineRet.CustomField3, lineRet.CustomField4, lineRet.CustomField5, lineRet.CustomField6, lineRet.CustomField7, lineRet.CustomField8, lineRet.CustomField9, lineRet.CustomField10, lineRet.CustomField11, lineRet.CustomField12, lineRet.CustomField13, lineRet.CustomField14, lineRet.CustomField15)

                                customFieldStringListTemp = New List(Of String)

                                ' For existing lines, the baseline is the reply line with the same
                                ' TxnLineID. If none matches, the list stays empty and each slot's
                                ' lookup below falls into the Catch, which logs it and moves on.
                                If addNewTxnLineID = False Then
                                    For Each salesOrderLineRet_ReponseMOD In salesOrderList.First.salesOrderLineRetList
                                        If salesOrderLineRet_ReponseMOD.TxnLineID = lineRet.TxnLineID Then
                                            customFieldStringListTemp = CustomFieldsListCopier(salesOrderLineRet_ReponseMOD.CustomField1, salesOrderLineRet_ReponseMOD.CustomField2, salesOrderLineRet_ReponseMOD.CustomField3, salesOrderLineRet_ReponseMOD.CustomField4, salesOrderLineRet_ReponseMOD.CustomField5, salesOrderLineRet_ReponseMOD.CustomField6, salesOrderLineRet_ReponseMOD.CustomField7, salesOrderLineRet_ReponseMOD.CustomField8, salesOrderLineRet_ReponseMOD.CustomField9, salesOrderLineRet_ReponseMOD.CustomField10, salesOrderLineRet_ReponseMOD.CustomField11, salesOrderLineRet_ReponseMOD.CustomField12, salesOrderLineRet_ReponseMOD.CustomField13, salesOrderLineRet_ReponseMOD.CustomField14, salesOrderLineRet_ReponseMOD.CustomField15)
                                        End If
                                    Next
                                End If

                                ' countLine restarts at zero for each line; it indexes
                                ' customFieldStringListTemp and numbers each DataExt request for
                                ' this line.
                                Dim countLine As Integer = 0

                                ' Three cases. A new line skips Null fields and sends every other
                                ' value. An existing line skips values equal to the service's. An
                                ' existing line with a differing value first deletes the old
                                ' value, then, unless the new value is Null, sends the new one
                                ' through the shared request code below.
                                For Each level In gCustomFieldList
                                    Dim countLineBefore As Integer = countLine

                                    Try
                                        If addNewTxnLineID = True And level = "Null" Then
                                            countLine = countLine + 1
                                            Continue For
                                        ElseIf addNewTxnLineID = True And Not level = "Null" Then
                                            countLine = countLine + 1
                                        Else
                                            If level = customFieldStringListTemp.Item(countLine) Then
                                                countLine = countLine + 1
                                                Continue For
                                            Else
                                                changeOfTxnLineID = True
                                                countLine = countLine + 1

                                                'DELETE custom field since there is new information. 
                                                BuildXmlTableHeaderDelRq("DataExt", countLine)

                                                ' If the delete cannot be built, the slot is
                                                ' abandoned and the new value is not sent either.
                                                If (BuildDataExtMod("Null", countLine, "", "", "", TableNameQB, TxnID, lineRet.TxnLineID) = False) Then
                                                    Continue For
                                                Else
                                                    '=========================================================
                                                    BuildXmlTableFooterDelRq("DataExt")


                                                    gResponse = gXmlBuilder.NewSendRequest()
                                                    GetAttributesFromDelRs("DataExt")

                                                    If gStatusSeverity = "Error" Then
                                                        NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & lineRet.TxnLineID & " Value: " & level, gIDKEYUpdating)
                                                        glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage & ". TxnLineID: " & lineRet.TxnLineID & ". Custom Field: " & level, gMyName, False)
                                                    End If

                                                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(TxnID, gXmlBuilder.GetXmlRequest))
                                                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(TxnID, gResponse & gResponseQBError))

                                                    ' A Null value needs only the delete just sent.
                                                    If level = "Null" Then
                                                        Continue For
                                                    End If

                                                End If

                                            End If 'End check same name

                                        End If

                                        ' Reached only with a value to send: a new line's non-Null
                                        ' field, or an existing line's changed field after its old
                                        ' value was deleted.
                                        If level = "Null" Then
                                            BuildXmlTableHeaderDelRq("DataExt", countLine)
                                        Else
                                            BuildXmlTableHeaderModRq("DataExt", countLine)
                                        End If

                                        If (BuildDataExtMod(level, countLine, "", "", "", TableNameQB, TxnID, lineRet.TxnLineID) = False) Then
                                            Continue For
                                        Else
                                            '=========================================================
                                            If level = "Null" Then
                                                BuildXmlTableFooterDelRq("DataExt")
                                            Else
                                                '=========================================================
                                                BuildXmlTableFooterModRq("DataExt")
                                            End If


                                            gResponse = gXmlBuilder.NewSendRequest()

                                            If level = "Null" Then
                                                GetAttributesFromDelRs("DataExt")
                                            Else
                                                GetAttributesFromModRs("DataExt")
                                            End If


                                            If gStatusSeverity = "Error" Then
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & lineRet.TxnLineID & " Value: " & level, gIDKEYUpdating)
                                                glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage & ". TxnLineID: " & lineRet.TxnLineID & ". Custom Field: " & level, gMyName, False)
                                            End If
                                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(TxnID, gXmlBuilder.GetXmlRequest))
                                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(TxnID, gResponse & gResponseQBError))
                                        End If

                                    Catch ex As Exception
                                        NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & level, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & ex.Message & ". TxnLineID: " & lineRet.TxnLineID & ". Custom Field: " & level, gMyName, False)
                                        ' The per-field Catch keeps one failed field from ending
                                        ' the line or the order, and advances countLine once from
                                        ' its starting value.
                                        countLine = countLineBefore + 1
                                    End Try


                                Next 'for each level

                            Next 'End For Each lineRet In SalesOrderLineRetList

                        End If 'End If salesOrderList.count > 0


                        'Refresh and store response locally
                        '==========================================================================================================================================================================================================
                        If GlobalVariable.gRefreshDatabase Then
                            ' Reads the record once more, so the local copy reflects the
                            ' custom-field changes made after the modify reply.
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, TxnID)
                            GetAttributes(TableNameQB)

                            salesOrderList = New List(Of SalesOrder)
                            WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)
                            ' Only the first record in the list receives the current gUserData.
                            salesOrderList.First.UserData = gUserData
                            For Each salesOrderRet In salesOrderList
                                For Each lineRet In salesOrderRet.salesOrderLineRetList
                                    ' Each ItemRef_ListID seen on a line is added to
                                    ' gTxnLineItemIDKEY once, with no duplicates.
                                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                                    End If
                                Next
                            Next

                            SendResponseToDatabase(salesOrderList)

                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without a refresh, the row is marked Updated only when
                            ' gSetOperationFieldToResult is set; otherwise it keeps the Updating
                            ' value set above.
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                            End If

                        End If
                        '=========================================================


                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(TxnID, gXmlBuilder.GetXmlRequest))
                        ' Pairs the builder's current request with the latest reply, which after a
                        ' refresh is the refresh query's reply.
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(TxnID, gResponse & gResponseQBError))

                    Else
                        ' The not-found message gets an extra warning before the error. Either
                        ' way, the operation field is not changed here and stays at Updating.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database SalesOrder Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else

                    ' The modify failed: the row is marked Error in every case, unlike the
                    ' validation failure below, which depends on gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)

                    glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage, gMyName, False)

                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                End If

            Else
                ' Nothing was sent for this order, so the error text from CheckBeforeSend_ModRq is
                ' stored as its reply.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, errortext))

                glog.LogEntry(gError, "SalesOrder table. TxnID: " & _tempSalesOrder.TxnID & ". Error . " & errortext, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                End If

                NewError(TableNameQB, "ModRecords", errortext, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            ' Exceptions reaching here, including from the modify loop or the refresh, are logged
            ' with the order's TxnID. The operation field keeps whatever value was last set.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesOrder table. TxnID:" & _tempSalesOrder.TxnID & ". " & ex.Message, gMyName, False)

            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Stores refreshed orders through the populate method for the configured database type. SQL
    ''' Server and Azure share one path, and a type not listed writes nothing. Errors are logged and
    ''' not rethrown, so ModRecords still marks the row Updated afterwards.
    ''' </summary>
    Public Sub SendResponseToDatabase(_salesOrderList As List(Of SalesOrder))

        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Me.AccessPopulate(_salesOrderList)
                Case DatabaseType.SQLServer
                    Me.SQLServerPopulate(_salesOrderList)
                Case DatabaseType.Azure
                    Me.SQLServerPopulate(_salesOrderList)
                Case DatabaseType.MySQL
                    Me.MySQLServerPopulate(_salesOrderList)
                Case DatabaseType.Oracle
                    Me.OraclePopulate(_salesOrderList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesOrder Response to database. " & ex.Message, gMyName, False)
        End Try

    End Sub

End Class
