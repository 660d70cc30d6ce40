' Pushes one database item receipt's changes to QuickBooks and, when that works, writes the
' refreshed receipt back to the database. ModRecords checks the record, reads the current
' QuickBooks copy, then sends a modify request, resending with the newest EditSequence while
' status 3200 comes back. It then pushes each changed custom field as its own DataExt modify or
' delete, queries the receipt again and hands it to SendResponseToDatabase, which picks a populate
' routine by database type. Nearly all state is global: gResponse and the status fields are read
' after each send, gXmlBuilder holds the request being built, and gRequestXmlList and
' gResponseXmlList collect TxnID-keyed request and response pairs.
Imports System.Data.OleDb
Imports Enumerations

Partial Public Class ItemReceipts
#Region " Events "
#End Region

#Region "Modify records on Quickbooks Based on 1 record from the Database"
    ''' <summary>
    ''' The outcome is left in gOperationResult and, on most paths, written to the database row
    ''' through SetOperationFieldTxnID. Failures are reported through NewError and the log rather
    ''' than thrown, so the caller keeps going with its next record.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempItemReceipt As ItemReceipt, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Cancellation is checked only here, on entry; a cancel raised after this point does
            ' not stop the requests below.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _TxnID As String = ""
            Dim _error As String = ""
            Dim _List As List(Of ItemReceipt) = New List(Of ItemReceipt)
            Dim _customFields As List(Of String) = New List(Of String)

            ' An empty string means the record passed the check. Any text sends control to the
            ' Else branch at the end, which records the error without contacting QuickBooks.
            _error = _tempItemReceipt.CheckBeforeSend_ModRq
            If _error = "" Then
                ' The QuickBooks copy as it was before the modify is parsed into _List. Its custom
                ' fields are compared below so that only changed fields are sent.
                SendRequestToQB_TxnID(TableNameQB, qbTableName.ItemReceipt, _tempItemReceipt.TxnID)
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    Call WalkItemReceiptQueryRs(_List, gResponse, False, False)
                End If

                ' Each pass rebuilds the whole modify request from _tempItemReceipt. A status code
                ' other than 3200 leaves the loop. On 3200 the response is walked for the receipt,
                ' and its EditSequence replaces the local one before the next pass.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim _errMod As String = _tempItemReceipt.BuildXml_ModRq()
                    ' BuildXml_ModRq has logged and recorded its error. The record is marked as a
                    ' failed modify.
                    If _errMod <> "" Then
                        ' The half-built request is stored next to the error text so that the
                        ' failed record still has a request/response pair.
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, _errMod))
                        gOperationResult = "Error"
                        Call SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then Exit Do
                    Dim _editList As List(Of ItemReceipt) = New List(Of ItemReceipt)
                    Call WalkItemReceiptQueryRs(_editList, gResponse, False, True)
                    _tempItemReceipt.EditSequence = _editList.First.EditSequence
                Loop

                ' A QuickBooks error string forces "Error" even when the status severity alone
                ' would report something else.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gResponse))
                ' Only modifies that succeed are counted.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' itemReceiptList is a class field. It is replaced here by the receipt parsed
                    ' from the modify response, and its TxnID drives the custom-field updates and
                    ' the re-query below.
                    itemReceiptList = New List(Of ItemReceipt)
                    Call WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, True)

                    _TxnID = itemReceiptList.First.TxnID
                    Call CustomFieldsListMaker(_tempItemReceipt.CustomField1, _tempItemReceipt.CustomField2, _tempItemReceipt.CustomField3, _tempItemReceipt.CustomField4, _tempItemReceipt.CustomField5, _tempItemReceipt.CustomField6, _tempItemReceipt.CustomField7, _tempItemReceipt.CustomField8,
                                           _tempItemReceipt.CustomField9, _tempItemReceipt.CustomField10, _tempItemReceipt.CustomField11, _tempItemReceipt.CustomField12, _tempItemReceipt.CustomField13, _tempItemReceipt.CustomField14, _tempItemReceipt.CustomField15)
                    Dim _CustomField As Integer = 0
                    ' _customFields holds the pre-modify QuickBooks values, taken from _List, in
                    ' field order 1 to 15. They are lined up by position against gCustomFieldList
                    ' in the loop.
                    _customFields = CustomFieldsListCopier(_List.First.CustomField1, _List.First.CustomField2, _List.First.CustomField3, _List.First.CustomField4, _List.First.CustomField5,
                                   _List.First.CustomField6, _List.First.CustomField7, _List.First.CustomField8, _List.First.CustomField9, _List.First.CustomField10, _List.First.CustomField11, _List.First.CustomField12,
                                   _List.First.CustomField13, _List.First.CustomField14, _List.First.CustomField15)

                    ' _CustomField is the zero-based index before the increment and the one-based
                    ' field number after it. For example, on the third entry index 2 is compared,
                    ' and if it differs the request is built for field 3. Matching values send
                    ' nothing. The text "Null" builds a delete request instead of a modify.
                    For Each _listCustomFieldData As String In gCustomFieldList
                        Dim _CustomFieldStart As Integer = _CustomField
                        Try
                            If _listCustomFieldData = _customFields(_CustomField) Then
                                _CustomField += 1
                                Continue For
                            Else
                                _CustomField += 1
                                If _listCustomFieldData = "Null" Then
                                    BuildXmlTableHeaderDelRq("DataExt", _CustomField)
                                Else
                                    BuildXmlTableHeaderModRq("DataExt", _CustomField)
                                End If
                                ' When BuildDataExtMod returns False, this field is skipped with
                                ' no request sent. The index has already advanced, so the
                                ' numbering stays aligned.
                                If BuildDataExtMod(_listCustomFieldData, _CustomField, "", "", "", "Item", _TxnID, "") = False Then
                                    Continue For
                                End If
                                If _listCustomFieldData = "Null" Then
                                    BuildXmlTableFooterDelRq("DataExt")
                                Else
                                    BuildXmlTableFooterModRq("DataExt")
                                End If
                                gResponse = gXmlBuilder.NewSendRequest
                                If _listCustomFieldData = "Null" Then
                                    GetAttributesFromDelRs("DataExt")
                                Else
                                    GetAttributesFromModRs("DataExt")
                                End If
                                ' A failed custom field is logged and recorded, but the remaining
                                ' fields are still sent and gOperationResult is not changed.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _listCustomFieldData, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: " & "ItemReceipt" & ". " & gStatusMessage & ". Custom Field: " & _listCustomFieldData, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(Of String, String)(_TxnID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(_TxnID, gResponse & gResponseQBError))
                            End If
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _listCustomFieldData, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: " & "ItemReceipt" & ". " & gStatusMessage & ". Custom Field: " & _listCustomFieldData, gMyName, False)
                            ' The index is reset to one past where this entry started, so an
                            ' exception at any point still leaves the next entry on the next field
                            ' number.
                            _CustomField = _CustomFieldStart + 1
                        End Try
                    Next

                    ' The receipt is queried again by the TxnID from the modify response, so the
                    ' database refresh gets the full current record, custom fields included.
                    Call SendRequestToQB_TxnID(TableNameQB, qbTableName.ItemReceipt, _TxnID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"
                        If gRefreshDatabase = True Then
                            itemReceiptList = New List(Of ItemReceipt)
                            Call WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, False)
                            ' Only the first receipt in the list carries gUserData into the
                            ' database.
                            itemReceiptList.First.UserData = gUserData
                            ' PurchaseOrder TxnIDs are gathered from the header's linked
                            ' transactions and from each line's LinkedTxnID. Duplicates and empty
                            ' IDs are skipped, and the results are added to a global list shared
                            ' with other code.
                            For Each _itemReceipt As ItemReceipt In itemReceiptList
                                For Each _linkedTxn As LinkedTxn In _itemReceipt.linkedTxnList
                                    If _linkedTxn.TxnType = "PurchaseOrder" Then
                                        If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(_linkedTxn.TxnID) = False And _linkedTxn.TxnID <> "" Then gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(_linkedTxn.TxnID)
                                    End If
                                Next
                                For Each itemLine As ItemLineRet In _itemReceipt.itemLineRetList
                                    If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(itemLine.LinkedTxnID) = False And itemLine.LinkedTxnID <> "" Then gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(itemLine.LinkedTxnID)
                                Next
                            Next
                            ' Item ListIDs from every line are gathered the same way into
                            ' gTxnLineItemIDKEY, with no duplicates and no empty values.
                            For Each _itemReceipt As ItemReceipt In itemReceiptList
                                For Each itemLine As ItemLineRet In _itemReceipt.itemLineRetList
                                    If gTxnLineItemIDKEY.Contains(itemLine.ItemRef_ListID) = False And itemLine.ItemRef_ListID <> "" Then gTxnLineItemIDKEY.Add(itemLine.ItemRef_ListID)
                                Next
                            Next
                            SendResponseToDatabase(itemReceiptList)
                            Call SetOperationFieldTxnID(TableNameDB, _TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without a refresh, the operation field is written only when
                            ' gSetOperationFieldToResult is set, and it is keyed by the database
                            ' record's TxnID rather than by the re-queried one.
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                Call SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                            End If
                        End If
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_TxnID, gResponse & gResponseQBError))
                    Else
                        ' This specific not-found message adds a warning on top of the generic
                        ' refresh error logged after it.
                        If (gStatusMessage = "A query request did not find a matching object in QuickBooks") Then
                            glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database ItemReceipt Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' The modify itself failed. The operation field is always marked "Error" here,
                    ' whatever gSetOperationFieldToResult says.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: " & "ItemReceipt" & ". " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    Call SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' No request was built for this record, so the stored request is whatever
                ' gXmlBuilder still holds.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemReceipt.TxnID, _error))
                glog.LogEntry(gError, "ItemReceipt table. TxnID: " & _tempItemReceipt.TxnID & ". Error . " & _error, gMyName, False)
                ' On a validation failure the operation field is written only when
                ' gSetOperationFieldToResult is set, unlike the modify-failure path above.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    Call SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _error, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Any exception the inner handlers do not catch ends the whole record here. It is
            ' logged with the record's TxnID and passed to NewError.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region " SendResponse "
    ''' <summary>
    ''' Azure shares the SQL Server populate path. A DbType not listed here writes nothing, and
    ''' populate errors are logged without being rethrown.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _itemReceiptList As List(Of ItemReceipt))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call AccessPopulate(_itemReceiptList)
                Case DatabaseType.SQLServer
                    Call SQLServerPopulate(_itemReceiptList)
                Case DatabaseType.Azure
                    Call SQLServerPopulate(_itemReceiptList)
                Case DatabaseType.MySQL
                    Call MySQLServerPopulate(_itemReceiptList)
                Case DatabaseType.Oracle
                    Call OraclePopulate(_itemReceiptList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemReceipt Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region

End Class
