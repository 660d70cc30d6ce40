' Pushes single purchase orders between QuickBooks and the database. One method re-reads a
' transaction into the database, one deletes a transaction in QuickBooks and optionally its local
' rows, and one validates and adds a record, then sends its custom fields and optionally re-reads
' the new transaction. The three methods pass results through shared globals rather than return
' values: gResponse, gStatusSeverity, gStatusCode and gStatusMessage after each request, and
' gOperationResult, which must be set before SetOperationFieldTxnID writes the row's outcome. Each
' checks gCancel after its first status event, and every exception is logged and recorded through
' NewError instead of being rethrown.
Imports SDKDB10
Partial Public Class PurchaseOrders
#Region "Constants"
#End Region
#Region "Variables"
#End Region

#Region "Methods"
    ''' <summary>
    ''' The query is keyed by gIDKEYUpdating, not by the argument; the argument's TxnID is used only
    ''' in the exception log entry.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempPurchaseOrder As PurchaseOrder)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The success test below reads the globals as these two calls leave them, so nothing
            ' may run between them and the test.
            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs a non-error severity and a non-empty response; VB's And evaluates both
            ' sides, which is harmless for these string compares.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                purchaseOrderList = New List(Of PurchaseOrder)
                WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)
                ' Only the first parsed order gets gUserData; if parsing yields no order, First
                ' throws and the Catch below records the error.
                purchaseOrderList.First.UserData = gUserData
                SendResponseToDatabase(purchaseOrderList)
                gOperationResult = "Refreshed"
                ' gOperationResult is assigned first because SetOperationFieldTxnID receives only
                ' the table and TxnID and takes the result from that global.
                SetOperationFieldTxnID(TableNameDB, purchaseOrderList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' This exact message adds a warning; the error entry and NewError below are still
                ' written.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                glog.LogEntry(gError, "Error Refreshing database PurchaseOrder Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch err As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & err.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", err.Message, gIDKEYUpdating)
        End Try
    End Sub
    Private Sub DeleteRecords(ByVal _tempPurchaseOrder As PurchaseOrder)
        Try
            ' Trial mode ends the call before any status event or request, so nothing is counted
            ' or recorded.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempPurchaseOrder.TxnID, TableNameQB)
            ' The request pair is read from gXmlBuilder after the send, and the response pair
            ' appends gResponseQBError so a QuickBooks error text is kept with the reply.
            gRequestXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gResponse & gResponseQBError))
            ' A status code of "0" is the only success case here; anything else goes to the error
            ' branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                ' Progress is reported as deletes so far against gRecordDeleteCount, e.g. 3 of 10.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPurchaseOrder.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempPurchaseOrder.TxnID, False)
                    ' Header and child rows keyed by the order's TxnID are removed; group lines
                    ' are removed below by each group's TxnLineID.
                    DeleteChildRecordFromDB("linkedtxnret", _tempPurchaseOrder.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlineret", _tempPurchaseOrder.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", _tempPurchaseOrder.TxnID)
                    ' This reaches the group lines loaded on the in-memory order, which UpdateQB
                    ' loads for every order marked delete.
                    For Each x In _tempPurchaseOrder.purchaseOrderLineGroupRetList
                        DeleteChildRecordFromDB("purchaseorderlineret", x.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPurchaseOrder.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: PurchaseOrder. Record: " & _tempPurchaseOrder.TxnID & ". " & gStatusMessage, gMyName, False)

                ' A failed delete writes "Error" to the row only when gSetOperationFieldToResult
                ' is on; a successful delete never writes the operation field here.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch err As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & err.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", err.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' _requestID becomes the request ID in the add header; the same order flows through
    ''' validation, send, custom fields and an optional refresh.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempPurchaseOrder As PurchaseOrder, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim newTxnID As String = ""
            Dim errorString As String = ""
            'We need to check before anything happens if this record meets the requirement to be added.
            errorString = _tempPurchaseOrder.CheckBeforeSend_AddRq()
            ' A validation message skips every request and goes straight to the Else branch that
            ' records it.
            If errorString = "" Then
                ' Header, body and footer are accumulated in gXmlBuilder in that order before
                ' NewSendRequest sends them as one request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add here with no request sent and no counter change, and the row
                ' is marked like a failed add.
                errorString = _tempPurchaseOrder.BuildXml_AddRq
                If errorString <> "" Then
                    gRequestXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, errorString))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error text forces "Error"; otherwise the result is the severity
                ' string, and later branches may overwrite it with "Added".
                If gResponseQBError <> "" Then gOperationResult = "Error" Else gOperationResult = gStatusSeverity
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gResponse))
                ' Only successful requests are counted, before RecordEvent reports them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    'We need to remove the existing record from the DB.
                    If gRefreshDatabase Then
                        ' Local rows are removed under the database TxnID; when refreshed, the
                        ' record comes back under the TxnID that QuickBooks assigned.
                        DeleteTxnRecordFromDB(TableNameDB, _tempPurchaseOrder.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempPurchaseOrder.TxnID)
                        DeleteChildRecordFromDB("purchaseorderlineret", _tempPurchaseOrder.TxnID)
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", _tempPurchaseOrder.TxnID)
                        For Each lineGroup In _tempPurchaseOrder.purchaseOrderLineGroupRetList
                            DeleteChildRecordFromDB("purchaseorderlineret", lineGroup.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If
                    purchaseOrderList = New List(Of PurchaseOrder)
                    WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, True, False)
                    ' The add response is parsed to learn the new TxnID, which every custom field
                    ' request and the refresh use.
                    newTxnID = purchaseOrderList.First.TxnID
                    ' The loop below iterates gCustomFieldList, which this call is relied on to
                    ' fill from the fifteen custom fields.
                    CustomFieldsListMaker(_tempPurchaseOrder.CustomField1, _tempPurchaseOrder.CustomField2, _tempPurchaseOrder.CustomField3, _tempPurchaseOrder.CustomField4, _tempPurchaseOrder.CustomField5, _tempPurchaseOrder.CustomField6, _tempPurchaseOrder.CustomField7, _tempPurchaseOrder.CustomField8, _tempPurchaseOrder.CustomField9, _tempPurchaseOrder.CustomField10, _tempPurchaseOrder.CustomField11, _tempPurchaseOrder.CustomField12, _tempPurchaseOrder.CustomField13, _tempPurchaseOrder.CustomField14, _tempPurchaseOrder.CustomField15)
                    Dim i As Integer = 0
                    For Each cf In gCustomFieldList
                        Try
                            ' i grows before BuildDataExtAdd is checked, so a skipped field still
                            ' uses a number: if field 2 is skipped, the next request uses ID 3.
                            i += 1
                            BuildXmlTableHeaderModRq("DataExt", i)
                            ' When BuildDataExtAdd returns False, no request is sent and no XML
                            ' pair is recorded for that field.
                            If Not BuildDataExtAdd(cf, i, "", "", "", TableNameQB, newTxnID, "") Then Continue For
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest()
                            GetAttributesFromModRs("DataExt")
                            ' A custom field error is logged and recorded, but the loop goes on
                            ' and gOperationResult is not changed by it.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & cf, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & cf, gMyName, False)
                            End If
                            gRequestXmlList.Add(New Tuple(Of String, String)(newTxnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(New Tuple(Of String, String)(newTxnID, gResponse & gResponseQBError))
                        Catch err As Exception
                            NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & cf, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: PurchaseOrder. " & gStatusMessage & ". Custom Field: " & cf, gMyName, False)
                        End Try
                    Next
                    If gRefreshDatabase Then
                        ' The new transaction is re-queried by its QuickBooks TxnID so the
                        ' database receives the stored values.
                        SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.PurchaseOrder, newTxnID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            purchaseOrderList = New List(Of PurchaseOrder)
                            WalkPurchaseOrderQueryRs(purchaseOrderList, gResponse, False, False)
                            purchaseOrderList.First.UserData = gUserData
                            For Each po In purchaseOrderList
                                For Each lineRet In po.purchaseOrderLineRetList
                                    ' Item ListIDs from every line are collected into
                                    ' gTxnLineItemIDKEY once each; ones already present are
                                    ' skipped.
                                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                                Next
                            Next
                            SendResponseToDatabase(purchaseOrderList)
                            gOperationResult = "Added"
                            ' The operation field is written against the TxnID QuickBooks
                            ' returned, which matches the refreshed rows.
                            SetOperationFieldTxnID(TableNameDB, purchaseOrderList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then glog.LogEntry(gWarning, "PurchaseOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            glog.LogEntry(gError, "Error Populating  PurchaseOrder   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh, the row is marked "Added" under its database TxnID,
                        ' and only when gSetOperationFieldToResult is on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                        End If
                    End If
                Else
                    ' A failed add always marks the row "Error", whatever
                    ' gSetOperationFieldToResult holds.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: PurchaseOrder. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, gXmlBuilder.GetXmlRequest()))
                ' The response entry holds the validation message in place of a QuickBooks reply.
                gResponseXmlList.Add(New Tuple(Of String, String)(_tempPurchaseOrder.TxnID, errorString))
                glog.LogEntry(gError, "PurchaseOrder table. TxnID: " & _tempPurchaseOrder.TxnID & ". Error . " & errorString, gMyName, False)

                ' Unlike a failed send, a validation failure writes "Error" to the row only when
                ' gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempPurchaseOrder.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", errorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch err As Exception
            ' Failures after the add was sent, such as First on an empty list, also land here, so
            ' the record may exist in QuickBooks though it is logged as an error.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PurchaseOrder table. TxnID:" & _tempPurchaseOrder.TxnID & ". " & err.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", err.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
End Class
