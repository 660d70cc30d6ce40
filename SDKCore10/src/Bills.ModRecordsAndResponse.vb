' Sends one bill's modify request to QuickBooks, records the outcome, and can write the returned
' bill back to the database. ModRecords validates the bill and builds the XML through header, body
' and footer calls on the shared gXmlBuilder. It sends the request and then reads the status
' globals filled from the response. A 3200 status pulls the current EditSequence from the response
' and resends. On success with gRefreshDatabase set, the response is parsed into billList and
' SendResponseToDatabase dispatches to the populate routine for the configured database type.
Imports System.Collections.Concurrent
Imports Enumerations
Imports DraviNex.SDKDB10
Imports SDKCore10.Module_SDKCore

Partial Public Class Bills


#Region "Modify Section"

    Private Sub ModRecords(ByVal _tempBill As Bill, ByVal _requestID As Integer)

        'General declarations
        Dim _ErrNumber As String
        Dim _ErrDescription As String

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only once, before any request is built, so a cancel during
            ' the send or retry loop is not seen here.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _ErrNumber = vbNullString
            _ErrDescription = vbNullString


            ' An empty string means the bill passed the pre-send checks; any other text is the
            ' error description used by the final Else branch.
            _ErrDescription = _tempBill.CheckBeforeSend_ModRq()
            If _ErrDescription = "" Then

' Each jump back to this label rebuilds the header, body and footer, so the resend carries the
' EditSequence taken from the 3200 response.
Modify:
                'All attributes or fields in QuickBooks that will be modify
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                _ErrDescription = _tempBill.BuildXml_ModRq()
                If _ErrDescription = "" Then
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest()
                    ' The checks below read gStatusCode, gResponseQBError, gStatusSeverity and
                    ' gStatusMessage after this call.
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim b As New List(Of Bill)

                        ' Only the first parsed bill is used, so a response holding no bill makes
                        ' First throw, and the Catch block logs it.
                        WalkBillQueryRs(b, gResponse, False, True)
                        _tempBill.EditSequence = b.First.EditSequence
                        GoTo Modify
                    End If

                    'Check for any error message
                    If gResponseQBError <> "" Then
                        ' Any QuickBooks error text overrides the severity as the operation
                        ' result.
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    ' Request and response are recorded before the success test, so both outcomes
                    ' leave a pair keyed by TxnID.
                    gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, gResponse & gResponseQBError))

                    ' Success needs both a severity other than Error and a non-empty response, so
                    ' an empty reply is logged as an error.
                    If gStatusSeverity <> "Error" And gResponse <> vbNullString Then
                        gRecordUpdated = gRecordUpdated + 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                        gOperationResult = "Updated"
                        If gRefreshDatabase Then

                            billList = New List(Of Bill)

                            WalkBillQueryRs(billList, gResponse, False, True)
                            ' UserData is set only on the first bill of the parsed list.
                            billList.First.UserData = gUserData

                            For Each _bill In billList
                                For Each _item In _bill.itemLineRetList
                                    ' Item and vendor IDs are added only when absent and
                                    ' non-empty, while linked purchase order IDs at the inner loop
                                    ' below are added without a duplicate check.
                                    If Not gTxnLineItemIDKEY.Contains(_item.ItemRef_ListID) And _item.ItemRef_ListID <> "" Then gTxnLineItemIDKEY.Add(_item.ItemRef_ListID)
                                Next
                                For Each _link In _bill.linkedTxnList
                                    If _link.TxnType = "PurchaseOrder" Then gTxnBillLinkedIDKEY.Add(_link.TxnID)
                                Next
                                If Not gVendorLinkedToBill.Contains(_bill.VendorRef_ListID) Then gVendorLinkedToBill.Add(_bill.VendorRef_ListID)
                            Next

                            ' The refreshed TxnID from the response, not the one sent, is then
                            ' written into the operation field.
                            SendResponseToDatabase(billList)
                            SetOperationFieldTxnID(TableNameDB, billList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else

                            'This is to fill the fields after insert or if exists, update
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                            End If

                        End If
                    Else
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error modifying record. Table: Bill. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"

                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                    End If
                Else
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                    End If
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            Else
                ' When validation fails, the validation message is stored as the response, so the
                ' request and response lists still pair up for this TxnID.
                gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, _ErrDescription))

                glog.LogEntry(gError, "Bill table. TxnID: " & _tempBill.TxnID & ". Error . " & _ErrDescription, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _ErrDescription, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions are logged and recorded through NewError, and not rethrown, so the caller
            ' continues with the next record.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Send Response to Database Section"

    Public Sub SendResponseToDatabase(_billList As List(Of Bill))
        Try
            ' Azure uses the SQL Server path. Any other DbType writes nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_billList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billList)

                Case DatabaseType.Azure
                    SQLServerPopulate(_billList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_billList)

                Case DatabaseType.Oracle
                    OraclePopulate(_billList)

            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Bill Response to database. " & ex.Message, gMyName, False)
            ' The error is recorded with an empty key because this method is not tied to one
            ' record being updated.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub

#End Region


End Class
