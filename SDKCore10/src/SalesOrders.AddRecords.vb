' Sends one locally stored sales order to QuickBooks as an add request and records the outcome.
' AddRecords validates the order, assembles its XML between a header and a footer in the shared
' gXmlBuilder, sends it, and reads the result from shared globals such as gStatusSeverity,
' gResponse and gResponseQBError. After a successful add it sends one data-extension request per
' collected custom field against the TxnID that QuickBooks returned. When gRefreshDatabase is set,
' it deletes the local rows and re-queries QuickBooks to rewrite them. Request/response pairs go
' to gRequestXmlList and gResponseXmlList keyed by TxnID, and errors go to both the log and
' NewError.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class SalesOrders

#Region "Add Records to Quickbooks: SalesOrder"
    ''' <summary>
    ''' Failures at each stage are reported through the log, NewError and the operation field
    ''' instead of being thrown; the outer Catch stops any remaining exception from escaping.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempSalesOrder As SalesOrder, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Cancellation is checked before validation, so a cancelled run sends nothing and
            ' leaves the row's operation field unchanged.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _newSalesOrderTxnID As String = ""
            Dim strError As String = ""
            ' Only an empty result from the pre-send check reaches QuickBooks; any text is treated
            ' as the error message and handled in the final Else branch.
            strError = _tempSalesOrder.CheckBeforeSend_AddRq()
            If strError = "" Then
                ' The header, body and footer must go into the shared gXmlBuilder in this order
                ' before NewSendRequest, because the request is assembled piece by piece.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result means the body could not be built (BuildXml_AddRq has logged
                ' and recorded the error). The row is marked as a failed add and nothing is sent.
                strError = _tempSalesOrder.BuildXml_AddRq
                If strError <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, strError))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                ' Fills the status globals tested below from the response just received.
                GetAttributesFromAddRs(TableNameQB)

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The pair is logged whatever the outcome, before the success test.
                gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gResponse))

                ' Success needs both a non-Error severity and a non-empty response, so a Warn
                ' severity that comes with a response body still counts as added.
                If Not gStatusSeverity = "Error" And Not gResponse = "" Then
                    ' Marking the row "Adding" now records that it was sent even if the
                    ' custom-field or refresh steps fail later; only those later steps change it
                    ' to "Added".
                    gOperationResult = "Adding"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        ' Child rows are removed as well, including line rows keyed by each line
                        ' group's TxnLineID, so the refresh below rewrites the whole order without
                        ' duplicates.
                        DeleteTxnRecordFromDB(TableNameDB, _tempSalesOrder.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempSalesOrder.TxnID)
                        DeleteChildRecordFromDB("salesorderlineret", _tempSalesOrder.TxnID)
                        DeleteChildRecordFromDB("salesorderlinegroupret", _tempSalesOrder.TxnID)
                        For Each lineGroupRet As SalesOrderLineGroupRet In _tempSalesOrder.salesOrderLineGroupRetList
                            DeleteChildRecordFromDB("salesorderlineret", lineGroupRet.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If

                    ' Parsing the add response yields the TxnID that QuickBooks assigned; the
                    ' custom fields and the refresh must target that id, not the local one.
                    salesOrderList = New List(Of SalesOrder)
                    WalkSalesOrderQueryRs(salesOrderList, gResponse, True, False)
                    _newSalesOrderTxnID = salesOrderList.First.TxnID

                    'Add Custom Fields
                    CustomFieldsListMaker(_tempSalesOrder.CustomField1,
                                             _tempSalesOrder.CustomField2,
                                             _tempSalesOrder.CustomField3,
                                             _tempSalesOrder.CustomField4,
                                             _tempSalesOrder.CustomField5,
                                             _tempSalesOrder.CustomField6,
                                             _tempSalesOrder.CustomField7,
                                             _tempSalesOrder.CustomField8,
                                             _tempSalesOrder.CustomField9,
                                             _tempSalesOrder.CustomField10,
                                             _tempSalesOrder.CustomField11,
                                             _tempSalesOrder.CustomField12,
                                             _tempSalesOrder.CustomField13,
                                             _tempSalesOrder.CustomField14,
                                             _tempSalesOrder.CustomField15)

                    ' i numbers each data-extension request from 1 and is passed to both the
                    ' header and BuildDataExtAdd.
                    Dim i As Integer = 0
                    For Each dataExt In gCustomFieldList
                        ' A per-field Try keeps one failing custom field from stopping the rest or
                        ' undoing the add.
                        Try
                            i = i + 1
                            BuildXmlTableHeaderModRq("DataExt", i)
                            ' A False result skips sending and logging for that field.
                            If BuildDataExtAdd(dataExt, i, "", "", "", TableNameQB, _newSalesOrderTxnID, "") Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest()
                                GetAttributesFromModRs("DataExt")

                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " & dataExt, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: " + "SalesOrder" + ". " + gStatusMessage + ". Custom Field: " & dataExt, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(_newSalesOrderTxnID, gXmlBuilder.GetXmlRequest))
                                ' The stored response joins gResponse and gResponseQBError, so any
                                ' QuickBooks error text is kept with the raw reply.
                                gResponseXmlList.Add(Tuple.Create(_newSalesOrderTxnID, gResponse & gResponseQBError))
                            Else
                                'No custom field to be added or passed TxnID is not valid
                            End If
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message + ". Custom Field: " & dataExt, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: " + "SalesOrder" + ". " + ex.Message + ". Custom Field: " & dataExt, gMyName, False)
                        End Try
                    Next

                    If gRefreshDatabase Then
                        'Simple refresh
                        SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.SalesOrder, _newSalesOrderTxnID)
                        GetAttributes(TableNameQB)
                        If Not gStatusSeverity = "Error" And Not gResponse = "" Then
                            salesOrderList = New List(Of SalesOrder)
                            WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)

                            ' gUserData is attached only to the first parsed order.
                            salesOrderList.First.UserData = gUserData

                            For Each _saleOrders In salesOrderList

                                For Each _salesOrderLineRet In _saleOrders.salesOrderLineRetList
                                    ' Collects the distinct item ListIDs from every line into
                                    ' gTxnLineItemIDKEY and skips ones already present.
                                    If Not gTxnLineItemIDKEY.Contains(_salesOrderLineRet.ItemRef_ListID) Then gTxnLineItemIDKEY.Add(_salesOrderLineRet.ItemRef_ListID)
                                Next

                            Next

                            SendResponseToDatabase(salesOrderList)

                            gOperationResult = "Added"
                            ' Uses the TxnID from the refreshed record, which is the new
                            ' QuickBooks id, because the row under the old id was deleted.
                            SetOperationFieldTxnID(TableNameDB, salesOrderList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' The "no matching object" message only adds a warning; the error log
                            ' and NewError below run for every failed refresh.
                            If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                                'Log Information: The record actually is empty.
                                glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating " & " SalesOrder  " & " Table. " + gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh the row keeps its local TxnID, and it becomes "Added"
                        ' only when gSetOperationFieldToResult is on; otherwise it stays "Adding".
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                        End If
                    End If

                Else
                    ' When the add response failed, the row is marked "Error" whatever
                    ' gSetOperationFieldToResult says, unlike the validation-failure branch below.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: " + "SalesOrder" + ". " + gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The validation message is stored as the response so the log pair explains why
                ' nothing was sent.
                gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, strError))
                glog.LogEntry(gError, "SalesOrder table. TxnID: " & _tempSalesOrder.TxnID + ". " + "Error . " + strError, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", strError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Unexpected exceptions are logged with the local TxnID, and the operation field is
            ' not updated here.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesOrder table. TxnID:" & _tempSalesOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

End Class
