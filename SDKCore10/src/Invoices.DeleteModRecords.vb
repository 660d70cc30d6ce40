' Pushes one edited or deleted invoice from the database to QuickBooks, then brings the database
' back in line with what QuickBooks holds. ModRecords re-reads the invoice to merge its lines and
' sends a modify request. It then sends each changed header and line custom field as its own
' DataExt modify or delete request. When gRefreshDatabase is set, it re-queries the invoice and
' saves the result. DeleteRecords sends a delete and, on status "0", removes the header and its
' child rows from the database. Both methods share state through globals: each response lands in
' gResponse and the gStatus fields that the next checks read, and each request/response pair is
' appended to gRequestXmlList and gResponseXmlList.
Imports SDKDB10.MySQL
Imports SDKDB10.Oracle


Partial Public Class Invoices

#Region "MOD & DELETE RECORDS"

#Region "MOD RECORD FROM QB"
    'Mod a record to the QuickBooks database
    Private Sub ModRecords(ByVal _tempInvoice As Invoice, ByVal _requestID As Integer)
        ' Each check reads the outcome of the latest QuickBooks call from shared globals
        ' (gResponse, gStatusSeverity, gStatusCode, gStatusMessage), so a new request must not be
        ' sent between a send and the checks that follow it. gIDKEYUpdating is assigned here only
        ' in the 3200 branch; every other NewError call uses whatever value it held on entry.
        Try
            'building the event messaging back to the client.
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            'checking whether the process was cancelled.
            If gCancel = True Then
                ' Cancelling here returns before any request is built, so nothing is added to the
                ' request/response lists for this invoice.
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Filled from the modify response; every DataExt request, the re-queries and the final
            ' operation field use it rather than the incoming TxnID.
            Dim responseTxnID As String = "" 'TxnID
            Dim ErrorMessage As String = ""
            Dim count As Integer = 0
            ' Becomes the line list actually sent: first the lines QuickBooks still has, in
            ' QuickBooks order, then the new lines.
            Dim invoiceLineRetList As New List(Of InvoiceLineRet)
            ' Holds the invoice as QuickBooks had it before the modify; its header custom fields
            ' are the baseline for the header DataExt comparison.
            Dim tempInvoiceList As New List(Of Invoice)
            ' Baseline values compared position by position with gCustomFieldList; a matching
            ' value means that field is unchanged and no request is sent for it.
            Dim CustomFieldList As New List(Of String)

            'Check for errors before sending it to Quickbooks.
            ErrorMessage = _tempInvoice.CheckBeforeSend_ModRq
            ' An empty string means the invoice passed the pre-send checks; any other text is
            ' logged and recorded by the Else branch at the end of the method.
            If ErrorMessage = "" Then

                'Before we send the request to QuickBooks, we need to get the EditSequence from the record to update.
                'We get it using a TxnQuery
                SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.Invoice, _tempInvoice.TxnID)
                GetAttributes(TableNameQB)
                ' If this pre-read fails or returns nothing, the merge below is skipped and the
                ' incoming line list is sent unchanged.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    WalkInvoiceQueryRs(tempInvoiceList, gResponse, False, False)

                    'Refresh Enumerations lines...
                    For Each Item In tempInvoiceList.First.invoiceLineRetList
                        ' A local line is kept only when QuickBooks still has a line with the same
                        ' TxnLineID, and it is added in QuickBooks order. For example, QuickBooks
                        ' lines A,B and local lines B,X,A,-1 give A,B here; X is dropped and the
                        ' -1 line is appended by the next loop.
                        For Each item1 In _tempInvoice.invoiceLineRetList
                            If Item.TxnLineID = item1.TxnLineID Then
                                invoiceLineRetList.Add(item1)
                            End If
                        Next
                    Next

                    For Each InvoiceLine As InvoiceLineRet In _tempInvoice.invoiceLineRetList
                        ' "-1" marks a line not yet in QuickBooks; appending these after the kept
                        ' lines gives the order that the line custom field step relies on.
                        If InvoiceLine.TxnLineID = "-1" Then
                            invoiceLineRetList.Add(InvoiceLine)
                        End If


                        If InvoiceLine.CustomFieldsHaveData = True Then
                            count += 1
                        End If
                    Next

                    ' The invoice now refers to this same list object, so BuildXml_ModRq sends
                    ' only merged lines, and TxnLineIDs assigned later to these line objects are
                    ' also seen through _tempInvoice.
                    _tempInvoice.invoiceLineRetList = invoiceLineRetList
                End If

                'Create the Invoice ModRq Aggregates
                Do
                    ' Each pass rebuilds the whole ModRq, so a retry carries the EditSequence
                    ' copied in the 3200 branch. The loop ends only through Exit Do or Exit Sub.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    'Adds all details of the record to the XMl Aggregate
                    ErrorMessage = _tempInvoice.BuildXml_ModRq
                    If ErrorMessage = "" Then
                        'Close ModRq Aggregate
                        BuildXmlTableFooterModRq(TableNameQB)
                        'Send request to the QuickBooks
                        gResponse = gXmlBuilder.NewSendRequest()
                        'Get attributes from ModRs Aggregate
                        GetAttributesFromModRs(TableNameQB)

                        ' The log text below treats status 3200 as a change made in QuickBooks
                        ' since the read. With gForceUpdateToQuickBooks set, the newer
                        ' EditSequence is taken and the loop sends again. Otherwise the record is
                        ' refreshed from QuickBooks and the method returns before any custom field
                        ' work.
                        If gStatusCode = "3200" Then
                            If gForceUpdateToQuickBooks = True Then
                                Dim _modRs As New List(Of Invoice)
                                WalkInvoiceQueryRs(_modRs, gResponse, False, True)
                                ' The EditSequence is read from the first invoice parsed out of
                                ' this rejected modify response.
                                _tempInvoice.EditSequence = _modRs.First.EditSequence
                            Else
                                gIDKEYUpdating = _tempInvoice.TxnID
                                RefreshRecords(_tempInvoice)
                                glog.LogEntry(gError, "Record with TxnID: " & gIDKEYUpdating & " didn't get updated to QuickBooks because a QuickBooks update was made. Table: Invoice", gMyName, False)
                                NewError(TableNameQB, "Updating QuickBooks: ", "Record with TxnID: " & gIDKEYUpdating & " didn't get updated to QuickBooks because a QuickBooks update was made. Table: Invoice", gIDKEYUpdating)
                                Exit Sub
                            End If
                        Else
                            ' Any other status code, success or error, leaves the loop; the checks
                            ' after it decide what happened.
                            Exit Do
                        End If
                    Else
                        ' The builder has logged and recorded the error; the record is marked
                        ' as a failed modify.
                        gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ErrorMessage))
                        gOperationResult = "Error"
                        ' Writes the Error result against the incoming TxnID before returning,
                        ' even though the modify never reached QuickBooks.
                        SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                        Exit Sub
                    End If
                Loop


                ' A non-empty gResponseQBError forces "Error"; otherwise the raw severity string
                ' becomes the operation result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity

                End If

                'Save Request and response to Global Variables
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest))
                ' This pair is saved whether or not the modify succeeded.
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse))

                ' The counter is raised only after the severity check, so error responses
                ' do not advance the progress count.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Only a successful modify advances the progress counter and reaches the
                    ' custom field and refresh steps.
                    gRecordUpdated += 1
                    'building the event messaging back to the client.
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    'Refresh data extension fields
                    invoiceList = New List(Of Invoice)
                    WalkInvoiceQueryRs(invoiceList, gResponse, False, True)
                    ' The TxnID comes from the first invoice in the modify response, not from the
                    ' incoming record.
                    responseTxnID = invoiceList.First.TxnID

                    'Add Custom field to the Qwc File
                    CustomFieldsListMaker(_tempInvoice.CustomField1, _tempInvoice.CustomField2, _tempInvoice.CustomField3, _tempInvoice.CustomField4, _tempInvoice.CustomField5, _tempInvoice.CustomField6, _tempInvoice.CustomField7, _tempInvoice.CustomField8, _tempInvoice.CustomField9, _tempInvoice.CustomField10, _tempInvoice.CustomField11, _tempInvoice.CustomField12, _tempInvoice.CustomField13, _tempInvoice.CustomField14, _tempInvoice.CustomField15)

                    ' count1 is the shared zero-based position in gCustomFieldList and
                    ' CustomFieldList. Every path adds exactly one per field, so the two lists
                    ' stay aligned, and after the increment it serves as the request ID. For
                    ' example, a changed third field moves count1 from 2 to 3 and is sent with
                    ' request ID 3.
                    Dim count1 As Integer = 0
                    CustomFieldList = CustomFieldsListCopier()

                    ' The comparison baseline is the header as queried before the mod. If that
                    ' query returned nothing, the baseline is all "Null", so every field with a
                    ' value is sent.
                    If tempInvoiceList.Count > 0 Then CustomFieldList = CustomFieldsListCopier(tempInvoiceList.First.CustomField1, tempInvoiceList.First.CustomField2, tempInvoiceList.First.CustomField3, tempInvoiceList.First.CustomField4, tempInvoiceList.First.CustomField5, tempInvoiceList.First.CustomField6, tempInvoiceList.First.CustomField7, tempInvoiceList.First.CustomField8, tempInvoiceList.First.CustomField9, tempInvoiceList.First.CustomField10, tempInvoiceList.First.CustomField11, tempInvoiceList.First.CustomField12, tempInvoiceList.First.CustomField13, tempInvoiceList.First.CustomField14, tempInvoiceList.First.CustomField15)

                    For Each dataExtName In gCustomFieldList
                        Dim count1Before As Integer = count1

                        Try

                            ' An equal value means QuickBooks already holds it: for example, "Net
                            ' 30" in both lists sends nothing.
                            If dataExtName = CustomFieldList(count1) Then
                                'Nothing to update. We skip it
                                count1 += 1
                                Continue For
                            Else
                                count1 += 1
                            End If


                            ' A value of "Null" removes the field, so a DelRq is built; any other
                            ' value is a ModRq. The header, footer and response parser must all
                            ' take the same branch.
                            If dataExtName = "Null" Then
                                BuildXmlTableHeaderDelRq("DataExt", count1)
                            Else
                                BuildXmlTableHeaderModRq("DataExt", count1)
                            End If

                            ' The empty last argument targets the invoice header; the line loop
                            ' below passes a TxnLineID instead.
                            If BuildDataExtMod(dataExtName, count1, "", "", "", TableNameQB, responseTxnID, "") = False Then
                                'If no dataext added, then it skips it, so we don't leave an empty open aggregate because that will leave a mess and throw error.
                                Continue For
                            End If

                            If dataExtName = "Null" Then
                                'Close ModRq Aggregate
                                BuildXmlTableFooterDelRq("DataExt")
                            Else
                                BuildXmlTableFooterModRq("DataExt")
                            End If


                            'Send request to the QuickBooks
                            gResponse = gXmlBuilder.NewSendRequest()
                            'Get attributes from ModRs Aggregate
                            If dataExtName = "Null" Then
                                GetAttributesFromDelRs("DataExt")
                            Else
                                GetAttributesFromModRs("DataExt")
                            End If

                            'Check for errors
                            If gStatusSeverity = "Error" Then
                                ' A failed field is logged, but the loop goes on and the remaining
                                ' fields are still sent.
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & dataExtName, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & dataExtName, gMyName, False)
                            End If

                            'Save Request and response to Global Variables
                            gRequestXmlList.Add(Tuple.Create(responseTxnID, gXmlBuilder.GetXmlRequest))
                            ' gResponseQBError is appended so that the stored response also
                            ' carries any QuickBooks error text.
                            gResponseXmlList.Add(Tuple.Create(responseTxnID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & dataExtName, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & dataExtName, gMyName, False)
                            ' Whether the exception came before or after the increment, count1
                            ' ends one past its starting value, so the next field still lines up
                            ' with its baseline.
                            count1 = count1Before + 1
                        End Try

                    Next

                    'Refresh data extension fields
                    SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.Invoice, responseTxnID)
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        'Refresh data extension fields
                        invoiceList = New List(Of Invoice)
                        WalkInvoiceQueryRs(invoiceList, gResponse, False, False)

                        Dim invoiceLineRetListCount As Integer = -1
                        Dim modDataExtLine As Boolean = False
                        ' Set for each line: True when the line entered this pass with TxnLineID
                        ' "-1", which selects the new-line path below.
                        Dim flagNew As Boolean = False

                        'Modifying Custom Fields item lines
                        If invoiceList.Count > 0 Then
                            ' Counts positions in invoiceLineRetList, which are matched against
                            ' positions in the refreshed QuickBooks line list.
                            Dim lineIndex As Integer = 0

                            For Each InvoiceLine In invoiceLineRetList

                                If InvoiceLine.TxnLineID = "-1" Then
                                    flagNew = True
                                    ' A new line takes the TxnLineID at its own position in
                                    ' the refreshed QuickBooks list. This relies on
                                    ' invoiceLineRetList holding the kept lines in QuickBooks
                                    ' order with the new lines after them. For example, with
                                    ' two kept lines and one new one, lineIndex is 2, so the
                                    ' new line takes the third returned TxnLineID.
                                    InvoiceLine.TxnLineID = invoiceList.First.invoiceLineRetList.Item(lineIndex).TxnLineID
                                Else
                                    flagNew = False
                                End If

                                lineIndex += 1

                                'Add Custom field to the Qwc File
                                CustomFieldsListMaker(InvoiceLine.CustomField1, InvoiceLine.CustomField2, InvoiceLine.CustomField3, InvoiceLine.CustomField4, InvoiceLine.CustomField5, InvoiceLine.CustomField6, InvoiceLine.CustomField7, InvoiceLine.CustomField8, InvoiceLine.CustomField9, InvoiceLine.CustomField10, InvoiceLine.CustomField11, InvoiceLine.CustomField12, InvoiceLine.CustomField13, InvoiceLine.CustomField14, InvoiceLine.CustomField15)
                                ' If no refreshed line has this TxnLineID, the baseline stays
                                ' empty. For an existing line, the index lookup below then throws,
                                ' and the Catch logs the field and advances count1.
                                CustomFieldList = New List(Of String)
                                For Each lineitem In invoiceList.First.invoiceLineRetList
                                    If lineitem.TxnLineID = InvoiceLine.TxnLineID Then
                                        CustomFieldList = CustomFieldsListCopier(lineitem.CustomField1, lineitem.CustomField2, lineitem.CustomField3, lineitem.CustomField4, lineitem.CustomField5, lineitem.CustomField6, lineitem.CustomField7, lineitem.CustomField8, lineitem.CustomField9, lineitem.CustomField10, lineitem.CustomField11, lineitem.CustomField12, lineitem.CustomField13, lineitem.CustomField14, lineitem.CustomField15)
                                    End If
                                Next
                                ' Restarted for each line, because each line has its own set of
                                ' custom field positions.
                                count1 = 0
                                For Each dataExtName In gCustomFieldList
                                    Dim count1LineBefore As Integer = count1
                                    Try
                                        ' A new line has nothing to delete, so "Null" fields are
                                        ' skipped; other values skip the baseline comparison and
                                        ' go straight to the ModRq further down.
                                        If flagNew = True And dataExtName = "Null" Then
                                            count1 += 1
                                            Continue For
                                        End If
                                        If flagNew = True And dataExtName <> "Null" Then
                                            count1 += 1
                                        Else
                                            ' Existing line: an unchanged value sends nothing.
                                            If dataExtName = CustomFieldList(count1) Then
                                                'Nothing to update. We skip it
                                                count1 += 1
                                                Continue For
                                            End If

                                            'Don't want to delete if one of the fields is empty. We want to keep the formula.
                                            modDataExtLine = True
                                            count1 += 1

                                            ' A changed field on an existing line is first
                                            ' deleted, and then a non-"Null" value falls through
                                            ' to a ModRq below. For example, "Red" to "Blue" sends
                                            ' a DelRq then a ModRq, both with request ID count1;
                                            ' "Red" to "Null" sends only the DelRq.
                                            BuildXmlTableHeaderDelRq("DataExt", count1)

                                            ' A False result here skips the field entirely,
                                            ' including the ModRq that would follow.
                                            If BuildDataExtMod("Null", count1, "", "", "", TableNameQB, responseTxnID, InvoiceLine.TxnLineID) = False Then
                                                'If no dataext added, then it skips it, so we don't leave an empty open aggregate because that will leave a mess and throw error.
                                                Continue For
                                            End If

                                            'Close ModRq Aggregate
                                            BuildXmlTableFooterDelRq("DataExt")

                                            gResponse = gXmlBuilder.NewSendRequest()
                                            'Get attributes from ModRs Aggregate
                                            GetAttributesFromDelRs("DataExt")
                                            'Check for errors
                                            If gStatusSeverity = "Error" Then
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & InvoiceLine.TxnLineID & " Value: " & dataExtName, gIDKEYUpdating)
                                                glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". TxnLineID: " & InvoiceLine.TxnLineID & ". Custom Field: " & dataExtName, gMyName, False)
                                            End If

                                            'Save Request and response to Global Variables
                                            gRequestXmlList.Add(Tuple.Create(responseTxnID, gXmlBuilder.GetXmlRequest))
                                            gResponseXmlList.Add(Tuple.Create(responseTxnID, gResponse & gResponseQBError))
                                            ' For a "Null" value the delete is the whole change,
                                            ' so nothing more is sent.
                                            If dataExtName = "Null" Then
                                                Continue For
                                            End If
                                        End If

                                        If dataExtName = "Null" Then
                                            BuildXmlTableHeaderDelRq("DataExt", count1)
                                        Else
                                            BuildXmlTableHeaderModRq("DataExt", count1)
                                        End If

                                        ' Passing the line's TxnLineID makes the DataExt apply to
                                        ' that invoice line rather than to the header.
                                        If BuildDataExtMod(dataExtName, count1, "", "", "", TableNameQB, responseTxnID, InvoiceLine.TxnLineID) = False Then
                                            'If no dataext added, then it skips it, so we don't leave an empty open aggregate because that will leave a mess and throw error.
                                            Continue For
                                        End If

                                        If dataExtName = "Null" Then
                                            'Close ModRq Aggregate
                                            BuildXmlTableFooterDelRq("DataExt")
                                        Else
                                            BuildXmlTableFooterModRq("DataExt")
                                        End If


                                        'Send request to the QuickBooks
                                        gResponse = gXmlBuilder.NewSendRequest()
                                        'Get attributes from ModRs Aggregate
                                        If dataExtName = "Null" Then
                                            GetAttributesFromDelRs("DataExt")
                                        Else
                                            GetAttributesFromModRs("DataExt")
                                        End If

                                        'Check for errors
                                        If gStatusSeverity = "Error" Then
                                            NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & InvoiceLine.TxnLineID & " Value: " & dataExtName, gIDKEYUpdating)
                                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". TxnLineID: " & InvoiceLine.TxnLineID & ". Custom Field: " & dataExtName, gMyName, False)
                                        End If

                                        'Save Request and response to Global Variables
                                        gRequestXmlList.Add(Tuple.Create(responseTxnID, gXmlBuilder.GetXmlRequest))
                                        gResponseXmlList.Add(Tuple.Create(responseTxnID, gResponse & gResponseQBError))


                                    Catch ex As Exception
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & dataExtName, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". TxnLineID: " & InvoiceLine.TxnLineID & ". Custom Field: " & dataExtName, gMyName, False)
                                        ' Same realignment as in the header loop, so one failing
                                        ' field does not shift later fields onto the wrong
                                        ' baseline value.
                                        count1 = count1LineBefore + 1
                                    End Try
                                Next
                            Next

                        End If


                        ' With gRefreshDatabase set, QuickBooks is queried once more so that the
                        ' database stores the final state, including the custom fields just sent.
                        If gRefreshDatabase = True Then
                            'After sending to QuickBooks, the record is refreshed and saved to the database
                            'Refresh Mod records
                            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.Invoice, responseTxnID)
                            GetAttributes(TableNameQB)

                            invoiceList = New List(Of Invoice)
                            WalkInvoiceQueryRs(invoiceList, gResponse, False, False)
                            ' Only the first parsed invoice receives gUserData.
                            invoiceList.First.UserData = gUserData

                            Dim invoice1 As Invoice
                            Dim invoicelineret1 As InvoiceLineRet
                            For Each invoice1 In invoiceList
                                For Each invoicelineret1 In invoice1.invoiceLineRetList
                                    'Only ListIDs not yet in the list are added
                                    If Not gTxnLineItemIDKEY.Contains(invoicelineret1.ItemRef_ListID) Then
                                        gTxnLineItemIDKEY.Add(invoicelineret1.ItemRef_ListID)
                                    End If
                                Next
                                'Only ListIDs not yet in the list are added
                                If Not gCustomerLinkedToInvoice.Contains(invoice1.CustomerRef_ListID) Then
                                    gCustomerLinkedToInvoice.Add(invoice1.CustomerRef_ListID)
                                End If
                            Next

                            'Delete setcredit child records from the DB
                            DeleteChildRecordFromDB("setcredit", _tempInvoice.TxnID)

                            ' Runs after the setcredit child rows for the incoming TxnID have been
                            ' cleared.
                            SendResponseToDatabase(invoiceList)

                            gOperationResult = "Updated"
                            ' Marks the row by the TxnID that QuickBooks returned, whereas the
                            ' branch without refresh marks the incoming TxnID.
                            SetOperationFieldTxnID(TableNameDB, responseTxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            ' Without a database refresh, the operation field is written only when
                            ' gSetOperationFieldToResult is set.
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                            End If
                        End If

                        ' Stores the most recent request and response, which is either the last
                        ' query or the last DataExt call.
                        gRequestXmlList.Add(Tuple.Create(responseTxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(responseTxnID, gResponse & gResponseQBError))
                    Else
                        ' This exact message text adds a warning; the error below is still logged
                        ' in every case.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Invoice Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' The modify failed or returned nothing. Error is written to the operation
                    ' field whatever gSetOperationFieldToResult says, unlike after a pre-send
                    ' check failure.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'Save Request and response to Global Variables
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ""))
                ' The request part is empty because no XML was built for a record that failed the
                ' pre-send checks.
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ErrorMessage))
                glog.LogEntry(gError, "Invoice table. TxnID: " & _tempInvoice.TxnID & ". Error . " & ErrorMessage, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                End If

                NewError(TableNameQB, "ModRecords", ErrorMessage, gIDKEYUpdating)
                'Update status event message
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Nothing is added to the request/response lists and no operation field is written
            ' from this handler.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Invoice table. TxnID:" & _tempInvoice.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)

        End Try

    End Sub
#End Region

#Region "DELETE RECORD FROM QB"

    'Deletes a record to the QuickBooks database
    Private Sub DeleteRecords(ByVal _tempInvoice As Invoice)
        ' Deletes the invoice in QuickBooks and, on success, removes it and its child rows from
        ' the database. Cancel, trial mode and failure each end the method without raising.
        Try
            ' Trial mode returns before any status event or cancel check, and nothing is recorded
            ' for the record.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            'building the event messaging back to the client.
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'checking whether the process was cancelled.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Deleting record in QuickBooks
            DeleteTxnRecordFromQB(_tempInvoice.TxnID, TableNameQB)


            'Save Request and response to Global Variables
            gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest))
            ' The pair is saved before the status check, so failed deletes are recorded as well.
            gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse & gResponseQBError))

            ' Only status "0" counts as success; any other code goes to the error branch.
            If gStatusCode = "0" Then

                gRecordDeleted += 1

                ' The progress event reports deleted records against gRecordDeleteCount.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempInvoice.TxnID, gMyName, False)

                ' Without gRefreshDatabase the record is removed only from QuickBooks, and the
                ' database rows are left in place.
                If gRefreshDatabase = True Then
                    'Delete Record from database
                    DeleteTxnRecordFromDB(TableNameDB, _tempInvoice.TxnID, False)

                    'Delete Child Records
                    DeleteChildRecordFromDB("linkedtxnret", _tempInvoice.TxnID)
                    ' Child rows keyed by the invoice TxnID are removed from each child table.
                    DeleteChildRecordFromDB("invoicelineret", _tempInvoice.TxnID)
                    DeleteChildRecordFromDB("invoicelinegroupret", _tempInvoice.TxnID)
                    ' Lines stored under a line group are removed by that group's TxnLineID. The
                    ' groups come from the passed-in invoice, so only the groups it lists are
                    ' covered.
                    For Each invoicelinegroupret In _tempInvoice.invoiceLineGroupRetList
                        DeleteChildRecordFromDB("invoicelineret", invoicelinegroupret.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempInvoice.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Invoice. Record: " & _tempInvoice.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The operation field is written only on failure, and only when
                ' gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' Exceptions are logged and recorded, but no operation field is written from here.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Invoice table. TxnID:" & _tempInvoice.TxnID & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region


#End Region

End Class
