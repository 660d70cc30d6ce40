' Sends a database row's changes to an existing QuickBooks sales receipt and writes the outcome
' back. ModRecords checks the row and queries the current receipt to decide which line items to
' send. It then posts the modify request, rebuilding it with a fresh EditSequence on status 3200,
' and compares each header and line custom field with what QuickBooks held, sending a DataExt
' modify or delete for each changed one. After a re-query it either hands the result to
' SendResponseToDatabase or only marks the row's operation field. QuickBooks results pass through
' shared globals such as gResponse, gStatusSeverity and gStatusMessage, so each send must be
' followed by its GetAttributes call before the status is read, and each request and response is
' appended to gRequestXmlList and gResponseXmlList.
Option Strict Off
Option Explicit On

Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class SalesReceipts

    '
    ' Events
    '

    Private Sub ModRecords(_tempSalesReceipt As SalesReceipt, _requestID As Integer)

        ' Sends one modify for _tempSalesReceipt, then brings its custom fields in line, reading
        ' every QuickBooks result from globals that each later send overwrites. _requestID labels
        ' only the main modify header; DataExt requests are labelled with the custom field
        ' position. Any exception not caught by the per-field handlers ends the method partway
        ' through.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' gCancel is read only here, so it is not rechecked between the many requests below.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _queryTxnID As String = ""
            Dim _errorMsg As String = ""

            Dim _index As Integer

            Dim _TempCustomFieldCount As Integer = 0

            Dim _tempSalesReceiptList As New List(Of SalesReceipt)
            Dim _tempSalesReceiptLineRetList As New List(Of SalesReceiptLineRet)

            Dim _tempCustomFieldList As New List(Of String)

            ' An empty string means the row passed the pre-send checks; any other text is the
            ' reason and leads to the final Else, where nothing is sent to QuickBooks.
            _errorMsg = _tempSalesReceipt.CheckBeforeSend_ModRq()
            If _errorMsg = "" Then

                'Use the TxnID to query QuickBooks before sending Modify Request
                SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesReceipt, _tempSalesReceipt.TxnID)
                'Get the attributes (Recordinfo, statusinfo) from the XML response
                GetAttributes(TableNameQB)
                ' Both tests run, since VB And does not short-circuit. If this lookup fails, the
                ' incoming line list is left untouched and _tempSalesReceiptLineRetList stays
                ' empty, so the later line custom field pass has no lines to walk.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Walk the query response and populate list
                    WalkSalesReceiptQueryRs(_tempSalesReceiptList, gResponse, False, False)
                    'Keep the line items that still exist in QuickBooks
                    For Each txnline In _tempSalesReceiptList.First.salesReceiptLineRetList
                        ' The outer loop runs over QuickBooks' lines, so kept lines follow
                        ' QuickBooks' order, not the database order. An incoming line whose
                        ' TxnLineID matches no QuickBooks line and is not "-1" is dropped from the
                        ' request. Example: QuickBooks has A, B and the row has B, X, -1; the list
                        ' becomes B, then the -1 line, and X is dropped.
                        For Each TempLine In _tempSalesReceipt.salesReceiptLineRetList
                            If txnline.TxnLineID = TempLine.TxnLineID Then
                                _tempSalesReceiptLineRetList.Add(TempLine)
                            End If
                        Next
                    Next
                    'Keep any new line items
                    For Each TempLine In _tempSalesReceipt.salesReceiptLineRetList
                        ' "-1" marks a line not yet in QuickBooks. These lines go after all kept
                        ' lines, and the positional TxnLineID lookup after the modify depends on
                        ' that order.
                        If TempLine.TxnLineID = "-1" Then
                            _tempSalesReceiptLineRetList.Add(TempLine)
                        End If
                        If TempLine.CustomFieldsHaveData = True Then
                            _TempCustomFieldCount = _TempCustomFieldCount + 1
                        End If
                    Next
                    ' Replaces the line list sent in the modify body. The same line objects stay
                    ' in _tempSalesReceiptLineRetList, so TxnLineIDs later assigned to new lines
                    ' also show on _tempSalesReceipt.
                    _tempSalesReceipt.salesReceiptLineRetList = _tempSalesReceiptLineRetList
                End If

' Re-entered from the 3200 branch. Header, body and footer are all rebuilt so the resent request
' carries the new EditSequence.
tryagain:
                'Create and add the request headers to xml string
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                'Create and add the modify request info to xml string
                _errorMsg = _tempSalesReceipt.BuildXml_ModRq()
                ' A non-empty message means the modify body could not be built; that case goes to
                ' the commented Else near the end.
                If _errorMsg = "" Then
                    'Finish the request xml string with the table footer 
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Make the request call to QuickBooks and get the response
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    ' The EditSequence is read from this response itself, walked with the last
                    ' flag True as for a modify reply, not from a separate query.
                    If gStatusCode = "3200" Then
                        'We tried to add an existing listid so get an edit sequence and try again
                        Dim _tempSalesReceiptList1 As New List(Of SalesReceipt)
                        WalkSalesReceiptQueryRs(_tempSalesReceiptList1, gResponse, False, True)
                        _tempSalesReceipt.EditSequence = _tempSalesReceiptList1.First.EditSequence
                        GoTo tryagain
                    End If

                    ' Any QuickBooks error text wins; otherwise the severity string itself becomes
                    ' the operation result.
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If
                    ' These lists gather every request and response pair in send order, keyed by
                    ' the row's TxnID here and by the TxnID from the modify reply for the DataExt
                    ' pairs below.
                    gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse))
                    ' On failure, control goes to the Else that marks the row "Error" and skips
                    ' all custom field work.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordUpdated = gRecordUpdated + 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                        ' salesReceiptList is a class-level list, replaced here with the receipt
                        ' returned by the modify; its TxnID is used for every later DataExt
                        ' request and query.
                        salesReceiptList = New List(Of SalesReceipt)
                        WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, True)
                        _queryTxnID = salesReceiptList.First.TxnID

                        ' The loop below reads gCustomFieldList position by position against
                        ' _TempCustomField, the values QuickBooks held before the modify, so both
                        ' must follow the same field order.
                        CustomFieldsListMaker(_tempSalesReceipt.CustomField1, _tempSalesReceipt.CustomField2, _tempSalesReceipt.CustomField3, _tempSalesReceipt.CustomField4, _tempSalesReceipt.CustomField5, _tempSalesReceipt.CustomField6, _tempSalesReceipt.CustomField7, _tempSalesReceipt.CustomField8, _tempSalesReceipt.CustomField9, _tempSalesReceipt.CustomField10, _tempSalesReceipt.CustomField11, _tempSalesReceipt.CustomField12, _tempSalesReceipt.CustomField13, _tempSalesReceipt.CustomField14, _tempSalesReceipt.CustomField15)

                        _index = 0
                        Dim _TempCustomField As New List(Of String)

                        ' When the first query brought nothing, the modify reply stands in for it.
                        If _tempSalesReceiptList.Count = 0 Then _tempSalesReceiptList.Add(salesReceiptList.First)
                        'Build and send dataextmodrq to serially Add/remove each custom field
                        'Do the Dataext add and remove only if the value needs to be added or removed.
                        _TempCustomField = CustomFieldsListCopier(_tempSalesReceiptList.First.CustomField1, _tempSalesReceiptList.First.CustomField2, _tempSalesReceiptList.First.CustomField3, _tempSalesReceiptList.First.CustomField4, _tempSalesReceiptList.First.CustomField5, _tempSalesReceiptList.First.CustomField6, _tempSalesReceiptList.First.CustomField7, _tempSalesReceiptList.First.CustomField8, _tempSalesReceiptList.First.CustomField9, _tempSalesReceiptList.First.CustomField10, _tempSalesReceiptList.First.CustomField11, _tempSalesReceiptList.First.CustomField12, _tempSalesReceiptList.First.CustomField13, _tempSalesReceiptList.First.CustomField14, _tempSalesReceiptList.First.CustomField15)
                        ' Only changed fields cause a request; equal values send nothing. _index
                        ' is the zero-based list position before its increment and the one-based
                        ' DataExt field number after it. Example: stored "Red", incoming "Blue" at
                        ' the second field; _index goes from 1 to 2 and field 2 is sent as a
                        ' modify with "Blue", while an incoming "Null" there sends a delete
                        ' instead.
                        For Each CF In gCustomFieldList
                            ' Saved so the Catch can set the position to exactly one past this
                            ' field, however far the Try got before failing.
                            Dim _indexBefore As Integer = _index
                            Try
                                If CF = _TempCustomField(_index) Then
                                    _index = _index + 1
                                    Continue For
                                Else
                                    _index = _index + 1
                                    ' The literal "Null" marks removal of a value; it selects the
                                    ' delete header, footer and response parsing instead of the
                                    ' modify ones.
                                    If CF = "Null" Then
                                        'Build the data ext request xml header for deleting a custom field
                                        BuildXmlTableHeaderDelRq("DataExt", _index)
                                    Else
                                        'Create and add the request headers to xml string
                                        BuildXmlTableHeaderModRq("DataExt", _index)
                                    End If

                                    'Build the data ext request xml for adding the custom field
                                    If BuildDataExtMod(CF, _index, "", "", "", TableNameQB, _queryTxnID, "") = False Then
                                        ' _index has already moved on, so skipping keeps the next
                                        ' field aligned; nothing is sent or recorded for this
                                        ' field.
                                        Continue For
                                    End If

                                    If CF = "Null" Then
                                        'Finish the request xml string with the table footer for deleting a custom field 
                                        BuildXmlTableFooterDelRq("DataExt")
                                    Else
                                        'Finish the request xml string with the table footer for adding a custom field
                                        BuildXmlTableFooterModRq("DataExt")
                                    End If

                                    'Make the request call to QuickBooks and get the response
                                    gResponse = gXmlBuilder.NewSendRequest

                                    If CF = "Null" Then
                                        'Process the response xml from quickbooks
                                        GetAttributesFromDelRs("DataExt")
                                    Else
                                        'Process the response xml from quickbooks
                                        GetAttributesFromModRs("DataExt")
                                    End If

                                    ' A failed field is logged and added to the error list but
                                    ' does not stop the remaining fields or change
                                    ' gOperationResult.
                                    If gStatusSeverity = "Error" Then

                                        'Add the custom field (with the error) to the error list
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & CF, gIDKEYUpdating)

                                        glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage & ". Custom Field: " & CF, gMyName, False)
                                    End If

                                    gRequestXmlList.Add(Tuple.Create(_queryTxnID, gXmlBuilder.GetXmlRequest))
                                    ' gResponseQBError is appended so the recorded response also
                                    ' carries any QuickBooks error text held for this send.
                                    gResponseXmlList.Add(Tuple.Create(_queryTxnID, gResponse & gResponseQBError))
                                End If
                            Catch ex As Exception
                                NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & CF, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & ex.Message & ". Custom Field: " & CF, gMyName, False)
                                ' Keeps alignment. If the failure came from reading
                                ' _TempCustomField, for example when it is shorter than
                                ' gCustomFieldList, the next field still compares against its own
                                ' position.
                                _index = _indexBefore + 1
                            End Try

                        Next

                        ' Queries again by the TxnID from the modify reply so the line list
                        ' includes the TxnLineIDs QuickBooks gave to the new lines.
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesReceipt, _queryTxnID)
                        'Get the attributes (Recordinfo, statusinfo) from the XML response
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            'Walk the query response and populate list
                            salesReceiptList = New List(Of SalesReceipt)
                            WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)

                            Dim _TempCustomField1 As List(Of String)
                            Dim _linenum As Integer = -1
                            Dim _addLineIndexFlag As Boolean = False
                            Dim _add3200err As Boolean = False

                            ' _tempSalesReceiptLineRetList holds the lines in the order the modify
                            ' sent them, kept lines first and new lines after. _k assumes
                            ' QuickBooks returns lines in that same order, so a new line at
                            ' position _k takes the TxnLineID of QuickBooks' line at _k. Example:
                            ' sent B, -1; QuickBooks returns B, C; the new line becomes C.
                            If salesReceiptList.Count > 0 Then
                                Dim _k As Integer = 0
                                For Each TempLine In _tempSalesReceiptLineRetList
                                    If TempLine.TxnLineID = "-1" Then
                                        _add3200err = True
                                        ' Changes the shared line object, so the rest of this pass
                                        ' and _tempSalesReceipt both see the real TxnLineID.
                                        TempLine.TxnLineID = salesReceiptList.First.salesReceiptLineRetList(_k).TxnLineID
                                    Else
                                        _add3200err = False
                                    End If
                                    _k = _k + 1
                                    CustomFieldsListMaker(TempLine.CustomField1, TempLine.CustomField2, TempLine.CustomField3, TempLine.CustomField4, TempLine.CustomField5, TempLine.CustomField6, TempLine.CustomField7, TempLine.CustomField8, TempLine.CustomField9, TempLine.CustomField10, TempLine.CustomField11, TempLine.CustomField12, TempLine.CustomField13, TempLine.CustomField14, TempLine.CustomField15)

                                    _TempCustomField1 = New List(Of String)
                                    ' Only existing lines have stored values to compare. For a new
                                    ' line _TempCustomField1 stays empty, and the new-line
                                    ' branches below never index it. If no QuickBooks line matches
                                    ' an existing TxnLineID, the list also stays empty, and each
                                    ' comparison throws into the Catch, which logs the field and
                                    ' moves on.
                                    If _add3200err = False Then
                                        For Each TempLine1 In salesReceiptList.First.salesReceiptLineRetList
                                            If TempLine1.TxnLineID = TempLine.TxnLineID Then
                                                _TempCustomField1 = CustomFieldsListCopier(TempLine1.CustomField1, TempLine1.CustomField2, TempLine1.CustomField3, TempLine1.CustomField4, TempLine1.CustomField5, TempLine1.CustomField6, TempLine1.CustomField7, TempLine1.CustomField8, TempLine1.CustomField9, TempLine1.CustomField10, TempLine1.CustomField11, TempLine1.CustomField12, TempLine1.CustomField13, TempLine1.CustomField14, TempLine1.CustomField15)
                                            End If
                                        Next
                                    End If

                                    _index = 0
                                    For Each CF In gCustomFieldList
                                        Dim _indexBefore As Integer = _index
                                        Try
                                            ' A new line has no stored values, so a "Null" removal
                                            ' is skipped and any other value goes straight to the
                                            ' modify below without a delete first.
                                            If _add3200err = True And CF = "Null" Then
                                                _index = _index + 1
                                                Continue For
                                            Else
                                                If _add3200err = True And CF <> "Null" Then
                                                    _index = _index + 1
                                                Else
                                                    ' On an existing line a changed value is written in
                                                    ' two steps: the old value is deleted here, then,
                                                    ' unless the new value is "Null", the modify after
                                                    ' this block writes the new one. Example: "Red" to
                                                    ' "Blue" sends a delete then a modify for that
                                                    ' field; "Red" to "Null" sends only the delete.
                                                    If CF = _TempCustomField1(_index) Then
                                                        _index = _index + 1
                                                        Continue For
                                                    Else
                                                        _addLineIndexFlag = True
                                                        _index = _index + 1
                                                    End If

                                                    'Build the data ext request xml header for deleting a custom field
                                                    BuildXmlTableHeaderDelRq("DataExt", _index)

                                                    'Build the data ext request xml for deleting a custom field
                                                    If BuildDataExtMod("Null", _index, "", "", "", TableNameQB, _queryTxnID, TempLine.TxnLineID) = False Then
                                                        ' This also skips the modify below, so nothing at
                                                        ' all is sent for this field.
                                                        Continue For
                                                    End If

                                                    'Finish the request xml string with the table footer for deleting a custom field 
                                                    BuildXmlTableFooterDelRq("DataExt")

                                                    'Make the request call to QuickBooks and get the response
                                                    gResponse = gXmlBuilder.NewSendRequest

                                                    'Process the response xml from quickbooks
                                                    GetAttributesFromDelRs("DataExt")

                                                    If gStatusSeverity = "Error" Then
                                                        'Add the custom field (with the error) to the error list
                                                        NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & TempLine.TxnLineID & " Value: " & CF, gIDKEYUpdating)
                                                        glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage & ". TxnLineID: " & TempLine.TxnLineID & ". Custom Field: " & CF, gMyName, False)
                                                    End If

                                                    gRequestXmlList.Add(Tuple.Create(_queryTxnID, gXmlBuilder.GetXmlRequest))
                                                    gResponseXmlList.Add(Tuple.Create(_queryTxnID, gResponse & gResponseQBError))

                                                    ' Removing a value needs only the delete, so the
                                                    ' modify below is skipped.
                                                    If CF = "Null" Then
                                                        Continue For
                                                    End If
                                                End If

                                            End If

                                            ' Reached by a new line with a value, or by an
                                            ' existing line whose old value was just deleted; the
                                            ' line's TxnLineID ties the request to that line.
                                            If CF = "Null" Then
                                                'Build the data ext request xml header for deleting a custom field
                                                BuildXmlTableHeaderDelRq("DataExt", _index)
                                            Else
                                                'Create and add the request headers to xml string
                                                BuildXmlTableHeaderModRq("DataExt", _index)
                                            End If

                                            'Build the data ext request xml for adding a custom field
                                            If BuildDataExtMod(CF, _index, "", "", "", TableNameQB, _queryTxnID, TempLine.TxnLineID) = False Then
                                                Continue For
                                            End If

                                            If CF = "Null" Then
                                                'Finish the request xml string with the table footer for deleting a custom field 
                                                BuildXmlTableFooterDelRq("DataExt")
                                            Else
                                                'Finish the request xml string with the table footer for adding a custom field 
                                                BuildXmlTableFooterModRq("DataExt")
                                            End If

                                            'Make the request call to QuickBooks and get the response
                                            gResponse = gXmlBuilder.NewSendRequest

                                            If CF = "Null" Then
                                                'Process the response xml from quickbooks
                                                GetAttributesFromDelRs("DataExt")
                                            Else
                                                'Process the response xml from quickbooks
                                                GetAttributesFromModRs("DataExt")
                                            End If

                                            ' As for header fields, an error here is recorded for
                                            ' this field only and the loop goes on.
                                            If gStatusSeverity = "Error" Then

                                                'Add the custom field (with the error) to the error list
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & TempLine.TxnLineID & " Value: " & CF, gIDKEYUpdating)

                                                glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage & ". TxnLineID: " & TempLine.TxnLineID & ". Custom Field: " & CF, gMyName, False)
                                            End If

                                            gRequestXmlList.Add(Tuple.Create(_queryTxnID, gXmlBuilder.GetXmlRequest))
                                            gResponseXmlList.Add(Tuple.Create(_queryTxnID, gResponse & gResponseQBError))

                                        Catch ex As Exception
                                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & CF, gIDKEYUpdating)
                                            glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & ex.Message & ". TxnLineID: " & TempLine.TxnLineID & ". Custom Field: " & CF, gMyName, False)
                                            ' Same realignment as in the header loop; the log also
                                            ' names the line's TxnLineID.
                                            _index = _indexBefore + 1
                                        End Try
                                    Next
                                Next
                            End If
                            ' With refresh on, the record is queried once more after all custom
                            ' field writes, so the database receives QuickBooks' final state.
                            If gRefreshDatabase = True Then
                                'Refresh the record
                                SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesReceipt, _queryTxnID)
                                'Get the attributes (Recordinfo, statusinfo) from the XML response
                                GetAttributes(TableNameQB)
                                salesReceiptList = New List(Of SalesReceipt)
                                WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)

                                ' gUserData is set only on the first receipt, the one whose TxnID
                                ' was queried.
                                salesReceiptList.First.UserData = gUserData

                                For Each current As SalesReceipt In salesReceiptList
                                    For Each Trans As SalesReceiptLineRet In current.salesReceiptLineRetList
                                        ' Collects each distinct item ListID used by the receipt's
                                        ' lines; an ID already present is not added twice.
                                        If Not gTxnLineItemIDKEY.Contains(Trans.ItemRef_ListID) Then gTxnLineItemIDKEY.Add(Trans.ItemRef_ListID)
                                    Next
                                Next

                                'Send records to DB
                                SendResponseToDatabase(salesReceiptList)
                                ' Set after the database write. SendResponseToDatabase logs its
                                ' own failures and does not rethrow, so the row is marked
                                ' "Updated" even if that write failed.
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _queryTxnID)

                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' Without refresh, the row is marked only when
                                ' gSetOperationFieldToResult is on, and by the row's TxnID rather
                                ' than the one from the modify reply.
                                If gSetOperationFieldToResult = True Then
                                    gOperationResult = "Updated"
                                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                                End If
                            End If

                            ' Records whichever request and response are current, which are those
                            ' of the last query or DataExt send.
                            gRequestXmlList.Add(Tuple.Create(_queryTxnID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(_queryTxnID, gResponse & gResponseQBError))
                        Else
                            ' Only the not-found message adds a warning; every failure of this
                            ' query is logged and recorded as an error, although the modify itself
                            ' had already succeeded.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Refreshing database SalesReceipt Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' The modify was rejected, so no custom field is touched and the row is
                        ' marked "Error" by its TxnID, whatever gSetOperationFieldToResult holds.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                Else
                    ' The modify body could not be built. BuildXml_ModRq has logged and recorded
                    ' the error, so the row is only marked as a failed modify; nothing is sent.
                    gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, _errorMsg))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Nothing has been built for this record here, so the request recorded is whatever
                ' gXmlBuilder currently returns, paired with the check's message. The row is
                ' marked "Error" only when gSetOperationFieldToResult is on.
                gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, _errorMsg))
                glog.LogEntry(gError, "SalesReceipt table. TxnID: " & _tempSalesReceipt.TxnID & ". Error . " & _errorMsg, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                End If

                NewError(TableNameQB, "ModRecords", _errorMsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Reached by any exception outside the per-field handlers, such as First on an empty
            ' list; it records the error but sets neither gOperationResult nor the operation
            ' field.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesReceipt table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the walked receipts through the populate routine matching the configured database
    ''' type. Exceptions from those routines are logged here and not rethrown, so the caller carries
    ''' on as if the write succeeded.
    ''' </summary>
    Private Sub SendResponseToDatabase(_salesReceiptList As List(Of SalesReceipt))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_salesReceiptList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_salesReceiptList)
                ' Azure is written the same way as SQL Server. Any other DbType writes
                ' nothing and raises no error.
                Case DatabaseType.Azure
                    SQLServerPopulate(_salesReceiptList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_salesReceiptList)
                Case DatabaseType.Oracle
                    OraclePopulate(_salesReceiptList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesReceipt Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

End Class
