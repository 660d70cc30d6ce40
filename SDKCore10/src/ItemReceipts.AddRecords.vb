' Sends one item receipt read from the database to QuickBooks as an add request, then attaches its
' custom fields to the new transaction through DataExt requests and, when gRefreshDatabase is on,
' re-queries that transaction and writes it back to the database. Each request is built as header,
' body and footer on the shared gXmlBuilder, sent, and its response parsed into shared globals
' such as gResponse, gStatusSeverity, gStatusMessage and gResponseQBError, which later steps read.
' Requests and their response or error text are appended to gRequestXmlList and gResponseXmlList,
' keyed by TxnID. The outcome goes to gOperationResult and the row's operation field, and
' progress, counts and cancellation are reported through events.
Partial Public Class ItemReceipts

#Region "Events Declaration"

#End Region

#Region "Datagrid"


    ''' <summary>
    ''' _requestID is only used as the request ID in the add request header. Any exception is caught
    ''' at the end, logged and recorded with NewError, so the caller never sees it; on that path the
    ''' operation field is not set.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempItemReceipt As ItemReceipt, ByVal _requestID As Integer)

        Dim vTxnID As String = ""
        Dim vCheckAddError As String

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            ' Cancellation is checked once, before anything is sent; after that the add and its
            ' follow-up requests run to the end.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            vTxnID = ""
            vCheckAddError = ""

            ' An empty return means the record passed the check; any other text is the reason it
            ' failed, handled in the Else branch at the end.
            vCheckAddError = _tempItemReceipt.CheckBeforeSend_AddRq()
            If vCheckAddError = "" Then
                ' Header, body and footer must be built in this order before NewSendRequest, and
                ' GetXmlRequest is read after sending so the logged request is the one just sent.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty return from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add here: nothing is sent or counted, and the record is marked
                ' as a failed add.
                vCheckAddError = _tempItemReceipt.BuildXml_AddRq
                If vCheckAddError <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, vCheckAddError))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                ' GetAttributesFromAddRs parses this response into the status and error globals
                ' that the checks below use.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                ' Any QuickBooks error text makes the result "Error"; otherwise the status
                ' severity itself becomes the result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gResponse))


                ' Only adds that succeed are counted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    'update record added count
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The old database rows for this TxnID and its child tables are removed before
                    ' the record is re-queried and rewritten below. Item lines inside item groups
                    ' are keyed by the group line's TxnLineID, so each is deleted separately.
                    If gRefreshDatabase Then
                        DeleteTxnRecordFromDB(TableNameDB, _tempItemReceipt.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempItemReceipt.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _tempItemReceipt.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempItemReceipt.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempItemReceipt.TxnID)
                        For Each itemgroupline In _tempItemReceipt.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", itemgroupline.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If

                    ' The add response is parsed into a fresh list to read the TxnID QuickBooks
                    ' assigned; if it holds no receipt, First throws and the outer Catch records
                    ' the error.
                    itemReceiptList = New List(Of ItemReceipt)()
                    WalkItemReceiptQueryRs(itemReceiptList, gResponse, True, False)

                    vTxnID = itemReceiptList.First.TxnID
                    ' The loop below sends one DataExt request for each entry in gCustomFieldList.
                    CustomFieldsListMaker(_tempItemReceipt.CustomField1, _tempItemReceipt.CustomField2, _tempItemReceipt.CustomField3, _tempItemReceipt.CustomField4, _tempItemReceipt.CustomField5, _tempItemReceipt.CustomField6, _tempItemReceipt.CustomField7, _tempItemReceipt.CustomField8, _tempItemReceipt.CustomField9, _tempItemReceipt.CustomField10, _tempItemReceipt.CustomField11, _tempItemReceipt.CustomField12, _tempItemReceipt.CustomField13, _tempItemReceipt.CustomField14, _tempItemReceipt.CustomField15)
                    Dim vRowID As Integer = 0
                    For Each vCustomField As String In gCustomFieldList
                        Try
                            ' Each DataExt request gets its own request ID, which is also the
                            ' position of the custom field sent.
                            vRowID = vRowID + 1
                            BuildXmlTableHeaderModRq("DataExt", vRowID)
                            ' When BuildDataExtAdd returns False, the field is skipped without
                            ' sending or logging, but vRowID has already advanced, so if field 2
                            ' is skipped, field 3 is still sent with request ID 3.
                            If Not BuildDataExtAdd(vCustomField, vRowID, "", "", "", "Item", vTxnID, "") Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")

                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")

                            ' A failed field is logged and recorded but changes neither
                            ' gOperationResult nor the loop, and the Catch does the same for
                            ' exceptions, so one bad field never stops the rest.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & vCustomField, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & gStatusMessage & ". Custom Field: " & vCustomField, gMyName, False)
                            End If
                            gRequestXmlList.Add(Tuple.Create(vTxnID, gXmlBuilder.GetXmlRequest))
                            ' The logged response joins the raw response and any QuickBooks error
                            ' text.
                            gResponseXmlList.Add(Tuple.Create(vTxnID, gResponse + gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & vCustomField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & gStatusMessage & ". Custom Field: " & vCustomField, gMyName, False)
                        End Try
                    Next
                    If gRefreshDatabase Then
                        ' The new transaction is queried by its TxnID, and GetAttributes parses
                        ' the reply into the status globals checked next.
                        SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.ItemReceipt, vTxnID)
                        GetAttributes(TableNameQB)

                        If gStatusSeverity <> "Error" And gResponse <> "" Then

                            itemReceiptList = New List(Of ItemReceipt)()
                            WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, False)
                            ' Only the first receipt in the list gets gUserData.
                            itemReceiptList.First.UserData = gUserData
                            ' Collects distinct, non-empty purchase order TxnIDs into a shared
                            ' list, from linked transactions of type PurchaseOrder and from each
                            ' item line's LinkedTxnID, which is taken without a type check. Two
                            ' lines linked to the same order add one entry.
                            For Each tempItemReceipt In itemReceiptList
                                For Each lnkTxn In tempItemReceipt.linkedTxnList
                                    If lnkTxn.TxnType = "PurchaseOrder" Then
                                        If Not gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(lnkTxn.TxnID) And lnkTxn.TxnID <> "" Then
                                            gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(lnkTxn.TxnID)
                                        End If
                                    End If
                                Next
                                For Each itemRetLine In tempItemReceipt.itemLineRetList
                                    If Not gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(itemRetLine.LinkedTxnID) And itemRetLine.LinkedTxnID <> "" Then
                                        gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(itemRetLine.LinkedTxnID)
                                    End If
                                Next
                            Next
                            ' Each distinct, non-empty item ListID used on an item line is added
                            ' once to gTxnLineItemIDKEY.
                            For Each tempItemReceipt In itemReceiptList
                                For Each itemRetLine In tempItemReceipt.itemLineRetList
                                    If Not gTxnLineItemIDKEY.Contains(itemRetLine.ItemRef_ListID) And itemRetLine.ItemRef_ListID <> "" Then
                                        gTxnLineItemIDKEY.Add(itemRetLine.ItemRef_ListID)
                                    End If
                                Next
                            Next
                            SendResponseToDatabase(itemReceiptList)
                            gOperationResult = "Added"
                            ' The operation field is set using the TxnID from the re-query, which
                            ' is the one QuickBooks assigned, not the TxnID of the input row.
                            SetOperationFieldTxnID(TableNameDB, itemReceiptList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This message adds a warning, but the error is logged and recorded in
                            ' every case, and gOperationResult keeps the value set from the add
                            ' response.
                            If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  ItemReceipt   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh, the operation field is written only when
                        ' gSetOperationFieldToResult is on, and it uses the input row's TxnID.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                        End If
                    End If
                Else
                    ' Reached when the add response had severity "Error" or was empty;
                    ' gStatusMessage comes from GetAttributesFromAddRs.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemReceipt. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' No request is built on this path, so the request logged is the builder's current
                ' content, and the check message is logged as the response.
                gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, vCheckAddError))
                glog.LogEntry(gError, "ItemReceipt table. TxnID: " & _tempItemReceipt.TxnID & ". Error . " & vCheckAddError, gMyName, False)
                ' Unlike the build failure above, a failed check sets the operation field only
                ' when gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", vCheckAddError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' The message logged here is the exception's own, not gStatusMessage.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


#End Region

End Class
