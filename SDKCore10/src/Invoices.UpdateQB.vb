' Pushes pending invoice changes from the local database to QuickBooks. UpdateQB gathers the
' invoices marked for refresh, update, add and delete into one list and attaches each one's line,
' linked-transaction and credit child rows by TxnID. It then hands each record to the routine for
' its Operation value. RefreshRecords and AddRecords send qbXML through the shared gXmlBuilder and
' read results from globals such as gResponse, gStatusSeverity and gStatusMessage, which every
' send overwrites, so each result must be read before the next request. Each request/response pair
' is appended to gRequestXmlList and gResponseXmlList under the invoice's TxnID.
Imports SDKCore
Imports Enumerations
Partial Public Class Invoices

    ''' <summary>
    ''' Returns True once every queued record has been tried, even if some failed, since per-record
    ''' failures are logged and skipped. It returns False only on cancellation or an error outside
    ''' the per-record handler.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Invoice table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Invoice table.")

            ' Counters and the request/response logs are reset so they hold only this run's
            ' traffic.
            gRecordSent = 0
            Dim Requestid As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            invoiceListToUpd = New List(Of Invoice)

            ' The four queries run in the order refresh, update, add, delete, and the list keeps
            ' that order, so records are sent to QuickBooks in that order. dataReaderObject is
            ' reused, so each reader is closed before the next is opened. A Nothing reader just
            ' skips its group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempInvoice As Invoice
                While dataReaderObject.Read()
                    tempInvoice = New Invoice
                    tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(tempInvoice)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempInvoice As Invoice
                While dataReaderObject.Read()
                    tempInvoice = New Invoice
                    tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(tempInvoice)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempInvoice As Invoice
                While dataReaderObject.Read()
                    tempInvoice = New Invoice
                    tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(tempInvoice)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim tempInvoice As Invoice
                While dataReaderObject.Read()
                    tempInvoice = New Invoice
                    tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(tempInvoice)
                End While
                dataReaderObject.Close()
            End If
            ' A cancel raised while loading stops the run before any request reaches QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child rows are loaded after all parents are collected, and each query is keyed by
            ' the parent's TxnID so the request builders see complete invoices.
            For Each tempInvoice As Invoice In invoiceListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("invoicelineret", tempInvoice.TxnID)
                While dataReaderObject.Read()
                    Dim tempInvoiceLineRet = New InvoiceLineRet()
                    tempInvoiceLineRet.SetDataFromDB(dataReaderObject)
                    tempInvoice.invoiceLineRetList.Add(tempInvoiceLineRet)
                End While
                dataReaderObject.Close()
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", tempInvoice.TxnID)
                While dataReaderObject.Read()
                    Dim tempLinkedTxn = New LinkedTxn()
                    tempLinkedTxn.SetDataFromDB(dataReaderObject)
                    tempInvoice.linkedTxnList.Add(tempLinkedTxn)
                End While
                dataReaderObject.Close()

                ' Only the setcredit reader is checked for Nothing. For an invoice with no
                ' credits, the loop simply adds nothing.
                dataReaderObject = GetDataRecordsByTableChildName("setcredit", tempInvoice.TxnID)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read()
                        Dim tempSetCredit = New SetCredit()
                        tempSetCredit.SetDataFromDB(dataReaderObject)
                        tempInvoice.setCreditList.Add(tempSetCredit)
                    End While
                    dataReaderObject.Close()
                End If

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            'Set record count
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            ' The progress totals come from the table entry for gCurrentTableNameDB, not from the
            ' list just built. AddRecords reports gRecordAdded against gRecordAddCount through
            ' RecordEvent, for example 2 of 5.
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            'Now updating in QuickBooks the records selected
            For Each invoiceUpd As Invoice In invoiceListToUpd
                ' Each record has its own Try, so an exception from one invoice is logged with its
                ' TxnID and the loop moves on to the next.
                Try
                    ' The called routines read these globals instead of parameters. RefreshRecords
                    ' queries QuickBooks with gIDKEYUpdating and stamps gUserData onto the
                    ' refreshed invoice.
                    gIDKEYUpdating = invoiceUpd.TxnID
                    gUserData = invoiceUpd.UserData
                    ' Operation must match one of these exact lowercase strings. A record with any
                    ' other value sends nothing but still uses up a request id.
                    If invoiceUpd.Operation = "delete" Then
                        DeleteRecords(invoiceUpd)
                    End If
                    If invoiceUpd.Operation = "add" Then
                        AddRecords(invoiceUpd, Requestid)
                    End If
                    If invoiceUpd.Operation = "update" Then
                        ModRecords(invoiceUpd, Requestid)
                    End If
                    If invoiceUpd.Operation = "refresh" Then
                        'dont need requestid for refresh, Qb is just looking in DB for this value
                        RefreshRecords(invoiceUpd)
                    End If
                    ' Every record advances Requestid, whether it succeeds or fails, so three
                    ' invoices get ids 1, 2 and 3 even when the second one throws.
                    Requestid += 1
                Catch ex As Exception
                    Requestid += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Invoice table. TxnID:" & invoiceUpd.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' Continue For skips this record's cancel check. Cancellation is then caught
                    ' after the next record or by the sub-routines themselves.
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Runs only after the whole list has been processed; a cancelled run returns before
            ' reaching it.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            ' Covers failures in loading or counting. An empty key is passed because no single
            ' record applies.
            glog.LogEntry(gError, "Error Updating QuickBooks Invoice table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The query uses gIDKEYUpdating, set by UpdateQB, not _tempInvoice. The parameter only appears
    ''' in the exception message.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempInvoice As Invoice)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' A refresh counts as successful only when the severity is not "Error" and a response
            ' body came back.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                invoiceList = New List(Of Invoice)
                WalkInvoiceQueryRs(invoiceList, gResponse, False, False)
                ' Only the first parsed invoice gets the caller's UserData. If the response parses
                ' to an empty list, First throws and the Catch below records the error.
                invoiceList.First.UserData = gUserData
                SendResponseToDatabase(invoiceList)

                ' gOperationResult is set before SetOperationFieldTxnID, which receives only the
                ' table and TxnID, so the outcome reaches it through the global.
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, invoiceList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning, but the failure is still logged and
                ' recorded as an error.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database Invoice Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Invoice table. TxnID:" & _tempInvoice.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one InvoiceAdd request with the given request id. On success it may replace the local
    ''' rows with QuickBooks' copy and adds custom fields as separate DataExt requests.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempInvoice As Invoice, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim txnId As String = ""
            Dim requestError = ""
            ' The pre-send check returns an empty string when the record can be sent; any other
            ' text is the reason it cannot.
            requestError = _tempInvoice.CheckBeforeSend_AddRq()
            If requestError = "" Then
                ' The header, body and footer must be built in that order into gXmlBuilder before
                ' NewSendRequest sends them as one request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from the body builder (which has logged and recorded the
                ' error) marks the record as a failed add. No request is sent.
                requestError = _tempInvoice.BuildXml_AddRq()
                If requestError <> "" Then
                    ' The partly built XML is still logged so the failed body can be inspected
                    ' next to its error text.
                    gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, requestError))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error forces "Error". Otherwise the operation field takes the
                ' severity string as returned.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse))
                ' Counted only when the add succeeded, just before RecordEvent reports it.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' The local rows, including child lines stored under each group's TxnLineID,
                    ' are deleted because QuickBooks' copy is written back under the new TxnID
                    ' further down.
                    If gRefreshDatabase Then
                        DeleteTxnRecordFromDB(TableNameDB, _tempInvoice.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempInvoice.TxnID)
                        DeleteChildRecordFromDB("invoicelineret", _tempInvoice.TxnID)
                        DeleteChildRecordFromDB("invoicelinegroupret", _tempInvoice.TxnID)
                        For Each invoiceLineGroupRet_temp As InvoiceLineGroupRet In _tempInvoice.invoiceLineGroupRetList
                            DeleteChildRecordFromDB("invoicelineret", invoiceLineGroupRet_temp.TxnLineID)
                        Next
                        DeleteChildRecordFromDB("setcredit", _tempInvoice.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If
                    invoiceList = New List(Of Invoice)
                    WalkInvoiceQueryRs(invoiceList, gResponse, True, False)
                    ' txnId is the identifier QuickBooks assigned, and the custom-field requests
                    ' and the re-query below are keyed on it.
                    txnId = invoiceList.First.TxnID
                    '===========================Custom Fields
                    CustomFieldsListMaker(_tempInvoice.CustomField1, _tempInvoice.CustomField2, _tempInvoice.CustomField3, _tempInvoice.CustomField4, _tempInvoice.CustomField5, _tempInvoice.CustomField6, _tempInvoice.CustomField7, _tempInvoice.CustomField8, _tempInvoice.CustomField9, _tempInvoice.CustomField10, _tempInvoice.CustomField11, _tempInvoice.CustomField12, _tempInvoice.CustomField13, _tempInvoice.CustomField14, _tempInvoice.CustomField15)
                    ' The counter is used as each DataExt request's id, so the fields are numbered
                    ' 1, 2, 3 in list order. A field skipped by the builder still uses up its
                    ' number.
                    Dim iCustomFieldCount = 0
                    For Each fieldName As String In gCustomFieldList
                        Try
                            iCustomFieldCount = iCustomFieldCount + 1
                            BuildXmlTableHeaderModRq("DataExt", iCustomFieldCount)
                            ' When BuildDataExtAdd returns False, nothing is sent for that field
                            ' and its request is not logged.
                            If BuildDataExtAdd(fieldName, iCustomFieldCount, "", "", "", TableNameQB, txnId, "") = False Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & fieldName, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & fieldName, gMyName, False)
                            End If
                            gRequestXmlList.Add(Tuple.Create(txnId, gXmlBuilder.GetXmlRequest()))
                            ' The logged response joins the body with any QuickBooks error text,
                            ' so both appear in one entry.
                            gResponseXmlList.Add(Tuple.Create(txnId, gResponse + gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & fieldName, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & fieldName, gMyName, False)
                        End Try

                    Next
                    '===========================End Custom Fields
                    If gRefreshDatabase Then
                        'This part will update the CustomerLinkedToInvoice list
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, txnId)
                        GetAttributes(TableNameQB)
                        ' The re-query uses the new txnId. Its lines feed the shared item and
                        ' customer ID lists, which are de-duplicated by the Contains checks.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            invoiceList = New List(Of Invoice)
                            WalkInvoiceQueryRs(invoiceList, gResponse, False, False)
                            invoiceList.First.UserData = gUserData
                            For Each o As Invoice In invoiceList
                                For Each invoiceLineRet As InvoiceLineRet In o.invoiceLineRetList
                                    If Not gTxnLineItemIDKEY.Contains(invoiceLineRet.ItemRef_ListID) Then
                                        gTxnLineItemIDKEY.Add(invoiceLineRet.ItemRef_ListID)
                                    End If
                                Next
                                If Not gCustomerLinkedToInvoice.Contains(o.CustomerRef_ListID) Then
                                    gCustomerLinkedToInvoice.Add(o.CustomerRef_ListID)
                                End If
                            Next
                            ' The re-queried invoice is written to the database, taking the place
                            ' of the rows deleted above.
                            SendResponseToDatabase(invoiceList)

                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, invoiceList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Invoice   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh, the row is marked only when
                        ' gSetOperationFieldToResult is set, and it is looked up by the local
                        ' TxnID because that row was not replaced.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                        End If
                    End If
                Else
                    ' Reached when the send returned an error severity or an empty response. The
                    ' record is marked "Error" regardless of gSetOperationFieldToResult.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Invoice. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' An empty request entry stands beside the check's message, so every attempted
                ' invoice appears in both logs.
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, requestError))
                glog.LogEntry(gError, "Invoice table. TxnID: " & _tempInvoice.TxnID & ". Error . " & requestError, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", requestError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions, for example First on an empty parse result, are logged here. The
            ' operation field is not updated in this path.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Invoice table. TxnID:" & _tempInvoice.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
