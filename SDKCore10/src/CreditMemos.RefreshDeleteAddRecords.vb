Imports Enumerations
Partial Public Class CreditMemos

#Region " Data "

#End Region

#Region " Operations Methods "

    ''' <summary>
    ''' The record fetched is the one keyed by gIDKEYUpdating. _tempCreditMemo is only used in the
    ''' error log.
    ''' </summary>
    Private Sub RefreshRecords(
                                  ByVal _tempCreditMemo As CreditMemo)
        Try
            'Raise event to the form; notify that we are starting retrieve all records
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            ' Cancelling here stops before any request is sent to QuickBooks.
            If gCancel Then
                'Raise event to the form; notify the operation was cancelled
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Start Building the Xml Doc
            SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, gIDKEYUpdating)
            'Start Building the Xml Doc
            GetAttributes(TableNameQB)
            If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                'Populate values
                creditMemoList = New List(Of CreditMemo)
                WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)
                ' First() throws on an empty list, and the Catch below reports that as an error.
                creditMemoList.First().UserData = gUserData
                'Send response to database
                SendResponseToDatabase(creditMemoList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, creditMemoList.First().TxnID)
                'Raise event to the form; notify that the operation was successful
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database CreditMemo Table. " & gStatusMessage, gMyName, False)

                'Raise error
                NewError(TableNameQB,
                         "Refreshing database: ",
                         gStatusMessage,
                         gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            'Raise error
            NewError(TableNameQB,
                     "RefreshRecords",
                     ex.Message,
                     gIDKEYUpdating)
        End Try

    End Sub
    Private Sub DeleteRecords(
                                 ByVal _tempCreditMemo As CreditMemo)
        Try
            ' Trial mode stops before any event or request. Only a warning is logged and no error
            ' is raised.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            'Raise event to the form; notify that we are starting retrieve all records
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                'Raise event to the form; notify the operation was cancelled
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Start Building the Xml Doc
            DeleteTxnRecordFromQB(_tempCreditMemo.TxnID, TableNameQB)
            ' Request and response are stored for every attempt, failed ones included, keyed by
            ' TxnID.
            gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse & gResponseQBError))
            ' Only status code "0" counts as a deletion. Any other code leaves the database
            ' untouched.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCreditMemo.TxnID, gMyName, False)

                ' With gRefreshDatabase off, QuickBooks is changed but the database copy is left
                ' as it was.
                If gRefreshDatabase Then
                    'Delete Main and Child from database
                    DeleteTxnRecordFromDB(TableNameDB, _tempCreditMemo.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempCreditMemo.TxnID)
                    DeleteChildRecordFromDB("creditmemolineret", _tempCreditMemo.TxnID)
                    DeleteChildRecordFromDB("creditmemolinegroupret", _tempCreditMemo.TxnID)
                    ' Lines inside a line group are removed by the group's TxnLineID rather than
                    ' the memo's TxnID, so each group in the list needs its own delete.
                    For Each sublist In _tempCreditMemo.creditMemoLineGroupRetList
                        DeleteChildRecordFromDB("creditmemolineret", sublist.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCreditMemo.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Raise error
                NewError(TableNameQB,
                         "DeleteRecords",
                         gStatusMessage,
                         gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CreditMemo. Record: " & _tempCreditMemo.TxnID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                End If
                'Raise event to the form; notify that we are starting retrieve all records
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            'Raise error 
            NewError(TableNameQB,
                     "DeleteRecords",
                     ex.Message,
                     gIDKEYUpdating)
        End Try
    End Sub
    Private Sub AddRecords(
                               ByVal _tempCreditMemo As CreditMemo,
                               ByVal _requestID As Integer)
        Dim newQBTxnID As String = ""
        Dim validation As String = ""
        Try
            'Raise event to the form; notify that we are starting retrieve all records
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Cancelling here stops before validation, so nothing is sent and no counter changes.
            If gCancel Then
                'Raise event to the form; notify the operation was cancelled
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            '' Validates the record
            validation = _tempCreditMemo.CheckBeforeSend_AddRq()
            If validation = "" Then
                'Start Building the Xml Doc
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the add before anything is sent to
                ' QuickBooks, and the record is marked as a failed add.
                validation = _tempCreditMemo.BuildXml_AddRq()
                If validation <> "" Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                '' Sends request to QB
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' Any QuickBooks error text forces "Error". Otherwise the result is the reported
                ' severity string.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse))

                ' Only a successful add is counted and raises RecordEvent.
                If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        'Delete Main and Child from database
                        DeleteTxnRecordFromDB(TableNameDB, _tempCreditMemo.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempCreditMemo.TxnID)
                        DeleteChildRecordFromDB("creditmemolineret", _tempCreditMemo.TxnID)
                        DeleteChildRecordFromDB("creditmemolinegroupret", _tempCreditMemo.TxnID)
                        ' Lines inside a line group are removed by the group's TxnLineID rather
                        ' than the memo's TxnID, so each group in the list needs its own delete.
                        For Each item In _tempCreditMemo.creditMemoLineGroupRetList
                            DeleteChildRecordFromDB("creditmemolineret", item.TxnLineID)
                        Next
                        'Raise event to the form; notify that we are starting retrieve all records
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If

                    '' After adding TXNID to records in the QB, walk through the response and add updated information to the database.
                    creditMemoList = New List(Of CreditMemo)
                    ' Only the TxnID that QuickBooks assigned is taken from the add response. The
                    ' custom fields and the refresh that follow are keyed by it, not by the
                    ' database TxnID.
                    WalkCreditMemoQueryRs(creditMemoList, gResponse, True, False)
                    newQBTxnID = creditMemoList.First().TxnID

                    '' Make a list of Customfields.
                    CustomFieldsListMaker(_tempCreditMemo.CustomField1,
                                          _tempCreditMemo.CustomField2,
                                          _tempCreditMemo.CustomField3,
                                          _tempCreditMemo.CustomField4,
                                          _tempCreditMemo.CustomField5,
                                          _tempCreditMemo.CustomField6,
                                          _tempCreditMemo.CustomField7,
                                          _tempCreditMemo.CustomField8,
                                          _tempCreditMemo.CustomField9,
                                          _tempCreditMemo.CustomField10,
                                          _tempCreditMemo.CustomField11,
                                          _tempCreditMemo.CustomField12,
                                          _tempCreditMemo.CustomField13,
                                          _tempCreditMemo.CustomField14,
                                          _tempCreditMemo.CustomField15)

                    '' Add Custom Fields
                    Dim _idKey As Integer = 0
                    ' Each custom field goes out as its own DataExt request. A failure or
                    ' exception on one field is recorded and the loop moves on to the next. With
                    ' three fields and no errors, the request IDs are 1, 2 and 3.
                    For Each item In gCustomFieldList

                        Try
                            _idKey += 1
                            BuildXmlTableHeaderModRq("DataExt", _idKey)
                            ' When BuildDataExtAdd returns False, no request is sent for this
                            ' field, but its _idKey number is still used up.
                            If Not BuildDataExtAdd(item, _idKey, "", "", "", TableNameQB, newQBTxnID, "") Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & item, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". Custom Field: " & item, gMyName, False)
                            End If
                            gRequestXmlList.Add(Tuple.Create(newQBTxnID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(newQBTxnID, gResponse & gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & item, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & ex.Message & ". Custom Field: " & item, gMyName, False)
                            Continue For
                        End Try


                    Next

                    '' After adding TXNID to records in the QB, walk through the response and add updated information to the database.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, newQBTxnID)
                    GetAttributes(TableNameQB)
                    If Not (gStatusSeverity = "Error") And gResponse <> "" Then
                        If gRefreshDatabase Then
                            '' After adding TXNID to records in the QB, walk through the response and add updated information to the database.
                            creditMemoList = New List(Of CreditMemo)
                            WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)
                            creditMemoList.First().UserData = gUserData
                            'Send response to database
                            SendResponseToDatabase(creditMemoList)
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, creditMemoList.First().TxnID)
                            'Raise event to the form; notify that the operation was successful
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Added"
                                ' Without a refresh, the result is written against the database's
                                ' own TxnID, since no row carries the new TxnID.
                                SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                            End If
                        End If
                    Else
                        If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Populating  CreditMemo   Table. " & gStatusMessage, gMyName, False)

                        'Raise error
                        NewError(TableNameQB,
                          "Populating",
                          gStatusMessage,
                          gIDKEYUpdating)
                    End If
                Else
                    'Raise error
                    NewError(TableNameQB,
                           "AddRecords",
                           gStatusMessage,
                           gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CreditMemo. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    ' Unlike the validation and delete failures, this sets the operation field
                    ' without checking gSetOperationFieldToResult.
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                    'Raise event to the form; notify that we are starting retrieve all records
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails validation is never sent. The validation text is stored as
                ' its response.
                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, validation))
                glog.LogEntry(gError, "CreditMemo table. TxnID: " & _tempCreditMemo.TxnID & ". Error . " & validation, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                End If
                NewError(TableNameQB,
                         "AddRecords",
                         validation,
                         gIDKEYUpdating)
                'Raise event to the form; notify that we are starting retrieve all records
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            'Raise error
            NewError(TableNameQB,
                     "AddRecords",
                     ex.Message,
                     gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
