' Pushes single sales-receipt refresh, delete and add operations to QuickBooks and mirrors each
' outcome into the database. Each method first checks the shared cancel flag, then builds or sends
' a request and reads the result from shared globals such as gResponse, gStatusSeverity,
' gStatusMessage and gXmlBuilder. Each request and response is appended to the GlobalVariable XML
' lists, keyed by TxnID. Failures are logged and recorded through NewError, and the Catch blocks
' do not rethrow, so a failed record leaves the caller free to continue with the next one.
Imports SDKCore10.Module_SDKCore

Partial Public Class SalesReceipts

    ''' <summary>
    ''' Re-queries QuickBooks by the global gIDKEYUpdating rather than by the parameter's TxnID, so
    ''' the caller must set that global first; the parameter is used only in the Catch message.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempSalesReceipt As SalesReceipt)
        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            ' Checked before any request is sent, so a cancelled run fires CancelEvent and leaves
            ' QuickBooks and the database untouched.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.SalesReceipt, gIDKEYUpdating)

            ' GetAttributes must run after the query so that gStatusSeverity and gStatusMessage
            ' describe this response before the test below reads them.
            GetAttributes(TableNameQB)
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                salesReceiptList = New List(Of SalesReceipt)
                WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)

                ' First raises an exception on an empty list, so a response that parses to no
                ' receipts ends in the Catch block instead of writing to the database.
                salesReceiptList.First.UserData = gUserData

                SendResponseToDatabase(salesReceiptList)
                gOperationResult = "Refreshed"
                ' gOperationResult is assigned just before SetOperationFieldTxnID, the same order
                ' every call site in this file keeps.
                SetOperationFieldTxnID(TableNameDB, salesReceiptList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else

                ' This only adds a warning; the error entry and NewError below are still recorded
                ' for a not-found result.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database SalesReceipt Table. " & gStatusMessage, gMyName, False)

                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. " & TableNameQB & " table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the receipt in QuickBooks by its own TxnID and, when gRefreshDatabase is set, also
    ''' removes its header, line and group rows locally.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempSalesReceipt As SalesReceipt)
        Try

            ' Trial mode returns before any status event or cancel check, with only a warning
            ' logged.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempSalesReceipt.TxnID, TableNameQB)

            ' The request and response pair is stored whether or not the delete succeeded; the
            ' response entry also carries any gResponseQBError text.
            GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
            GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse & gResponseQBError))

            ' Only a status code of "0" counts as a successful delete; any other code goes to the
            ' error branch.
            If gStatusCode = "0" Then

                ' gRecordDeleted is compared with gRecordDeleteCount by listeners of RecordEvent
                ' to report progress.
                GlobalVariable.gRecordDeleted += 1
                RaiseEvent RecordEvent(GlobalVariable.gRecordDeleted, GlobalVariable.gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesReceipt.TxnID, gMyName)

                If GlobalVariable.gRefreshDatabase = True Then

                    ' Example: a receipt with two line groups produces five deletes: the header
                    ' row, the line and group rows keyed by TxnID, then the line rows keyed by
                    ' each group's TxnLineID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempSalesReceipt.TxnID)

                    DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceipt.TxnID)
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", _tempSalesReceipt.TxnID)

                    For Each t As SalesReceiptLineGroupRet In _tempSalesReceipt.salesReceiptLineGroupRetList
                        DeleteChildRecordFromDB("salesreceiptlineret", t.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesReceipt.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")

                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else

                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesReceipt. Record: " & _tempSalesReceipt.TxnID & ". " & gStatusMessage, gMyName)

                ' On failure the operation field is written only when gSetOperationFieldToResult
                ' is set, whereas the add failure paths below set it unconditionally.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesReceipt table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one receipt to QuickBooks, sends its custom fields as DataExt requests against the new
    ''' TxnID, then optionally re-reads the receipt so that the database holds the QuickBooks copy.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempSalesReceipt As SalesReceipt, ByVal _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim newTxnID As String = ""
            Dim CheckIfDuplicatedRecord As String = "" 'IsError IdKey Duplicated, and txnid on that case

            ' An empty string means the pre-check passed; any other value is the error text used
            ' in the final Else branch.
            CheckIfDuplicatedRecord = _tempSalesReceipt.CheckBeforeSend_AddRq

            If CheckIfDuplicatedRecord = "" Then

                ' The header takes _requestID and must be built before BuildXml_AddRq appends the
                ' body; the footer closes it afterwards.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result (BuildXml_AddRq has logged and recorded the error) marks the
                ' row as a failed add and ends the add before the footer is built and before
                ' anything is sent.
                CheckIfDuplicatedRecord = _tempSalesReceipt.BuildXml_AddRq
                If CheckIfDuplicatedRecord <> "" Then
                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, CheckIfDuplicatedRecord))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                ' NewSendRequest returns the raw reply, which replaces gResponse before
                ' GetAttributesFromAddRs parses it.
                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromAddRs(TableNameQB)

                ' Any QuickBooks error text forces "Error" regardless of severity; otherwise the
                ' severity string becomes the operation result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse))

                ' Success needs both a non-error severity and a non-empty response; an empty reply
                ' is treated as a rejection.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    GlobalVariable.gRecordAdded += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)

                    If GlobalVariable.gRefreshDatabase = True Then

                        ' Rows stored under the pre-add TxnID are removed here, before the receipt
                        ' re-read from QuickBooks is written later under its new TxnID.
                        DeleteTxnRecordFromDB(TableNameDB, _tempSalesReceipt.TxnID)

                        DeleteChildRecordFromDB("salesreceiptlineret", _tempSalesReceipt.TxnID)

                        DeleteChildRecordFromDB("salesreceiptlinegroupret", _tempSalesReceipt.TxnID)

                        For Each t As SalesReceiptLineGroupRet In _tempSalesReceipt.salesReceiptLineGroupRetList
                            DeleteChildRecordFromDB("salesreceiptlineret", t.TxnLineID)
                        Next

                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If

                    salesReceiptList = New List(Of SalesReceipt)
                    ' The add response is parsed only to learn the TxnID that QuickBooks assigned.
                    WalkSalesReceiptQueryRs(salesReceiptList, gResponse, True)

                    ' newTxnID keys every later DataExt request, XML log entry and the refresh
                    ' query, because the local TxnID no longer identifies the record.
                    newTxnID = salesReceiptList.First.TxnID

                    'Custom Field
                    '___________________________________________________________
                    CustomFieldsListMaker(_tempSalesReceipt.CustomField1, _tempSalesReceipt.CustomField2, _tempSalesReceipt.CustomField3, _tempSalesReceipt.CustomField4, _tempSalesReceipt.CustomField5, _tempSalesReceipt.CustomField6, _tempSalesReceipt.CustomField7, _tempSalesReceipt.CustomField8, _tempSalesReceipt.CustomField9, _tempSalesReceipt.CustomField10, _tempSalesReceipt.CustomField11, _tempSalesReceipt.CustomField12, _tempSalesReceipt.CustomField13, _tempSalesReceipt.CustomField14, _tempSalesReceipt.CustomField15)

                    ' Used as the request ID and field position for each DataExt request,
                    ' starting at 1.
                    Dim ID_INDEX As Integer = 0
                    ' gCustomFieldList is filled by CustomFieldsListMaker just above; the inner
                    ' Try keeps one failing field from stopping the remaining fields.
                    For Each cfName As String In gCustomFieldList
                        Try

                            ID_INDEX += 1

                            ' DataExt ModRq
                            '-------------

                            BuildXmlTableHeaderModRq("DataExt", ID_INDEX)

                            '-------------

                            If BuildDataExtAdd(cfName, ID_INDEX, "", "", "", TableNameQB, newTxnID) = False Then
                                ' A skipped field sends nothing, but ID_INDEX has already
                                ' advanced, so with three fields and the second skipped the third
                                ' still uses index 3.
                                Continue For
                            End If

                            BuildXmlTableFooterModRq("DataExt")

                            gResponse = gXmlBuilder.NewSendRequest

                            GetAttributesFromModRs("DataExt")

                            ' A DataExt error is logged and recorded but does not change
                            ' gOperationResult, so the add itself can still be reported as
                            ' "Added".
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & cfName, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage & ". Custom Field: " & cfName, gMyName)
                            End If

                            ' These entries are keyed by newTxnID, unlike the add entries above,
                            ' which use the local TxnID.
                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(newTxnID, gXmlBuilder.GetXmlRequest))
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(newTxnID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & cfName, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & ex.Message & ". Custom Field: " & cfName, gMyName)
                        End Try
                    Next

                    If GlobalVariable.gRefreshDatabase = True Then

                        ' The query uses newTxnID, so the database receives the QuickBooks version
                        ' of the receipt after its custom fields were sent.
                        SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.SalesReceipt, newTxnID)

                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then

                            salesReceiptList = New List(Of SalesReceipt)
                            WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)

                            salesReceiptList.First.UserData = gUserData

                            For Each t As SalesReceipt In salesReceiptList

                                For Each c As SalesReceiptLineRet In t.salesReceiptLineRetList

                                    ' Collects each distinct item ListID from the receipt lines;
                                    ' for lines with items A, B, A, only A and B are added.
                                    If gTxnLineItemIDKEY.Contains(c.ItemRef_ListID) = False Then
                                        gTxnLineItemIDKEY.Add(c.ItemRef_ListID)
                                    End If

                                Next

                            Next

                            SendResponseToDatabase(salesReceiptList)

                            gOperationResult = "Added"

                            SetOperationFieldTxnID(TableNameDB, salesReceiptList.First.TxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else

                            If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If

                            ' A failed re-read after a successful add is logged as an error, and
                            ' gOperationResult keeps the value set from the add response.
                            glog.LogEntry(gError, "Error Populating  SalesReceipt   Table. " & gStatusMessage, gMyName, False)

                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If

                    Else

                        ' Without a refresh, "Added" is written against the local TxnID, and only
                        ' when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                        End If

                    End If

                Else
                    ' A rejected add always writes "Error" to the operation field, whatever
                    ' gSetOperationFieldToResult holds.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: SalesReceipt. " & gStatusMessage, gMyName)

                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If

            Else
                ' The pre-check failed, so nothing was built or sent for this receipt; the
                ' response entry holds the pre-check message instead of a QuickBooks reply.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, CheckIfDuplicatedRecord))
                glog.LogEntry(gError, TableNameQB & " table. TxnID: " & _tempSalesReceipt.TxnID & ". Error . " & CheckIfDuplicatedRecord, gMyName)

                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                End If

                NewError(TableNameQB, "AddRecords", CheckIfDuplicatedRecord, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            ' Any exception from building, sending, parsing or the database calls ends here and is
            ' recorded against gIDKEYUpdating.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & TableNameQB & " table. TxnID:" & _tempSalesReceipt.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
