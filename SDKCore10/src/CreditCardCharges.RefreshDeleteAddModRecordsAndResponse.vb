' Sends single CreditCardCharge refresh, delete, add and modify requests to QuickBooks and mirrors
' each outcome into the local database. The methods coordinate through shared globals. The request
' builders fill gXmlBuilder, and the reply lands in gResponse. A GetAttributes-style call then
' sets gStatusCode, gStatusSeverity, gStatusMessage and gResponseQBError, so it must run after the
' send and before any status is read. Successful replies are parsed by WalkCreditCardChargeQueryRs
' into creditCardChargeList and written through SendResponseToDatabase. Delete, add and modify
' also append each request/response pair to gRequestXmlList and gResponseXmlList, keyed by TxnID.
Imports SDKDB10
Imports Enumerations

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Queries QuickBooks by gIDKEYUpdating, not by the parameter's TxnID; the parameter is used
    ''' only in the exception log text.
    ''' </summary>
    Private Sub RefreshRecords(_tempCreditCardCharge As CreditCardCharge)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            ' GetAttributes must follow the query so the status globals tested next describe this
            ' reply rather than an earlier one.
            SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditCardCharge, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' And does not short-circuit, so both tests are always evaluated; an empty reply
            ' counts as a failure even when the severity is not "Error".
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                creditCardChargeList = New List(Of CreditCardCharge)
                WalkCreditCardChargeQueryRs(creditCardChargeList, gResponse, False, False)
                ' First() throws if the walk produced no records; the Catch below then logs the
                ' error and records it through NewError.
                creditCardChargeList.First().UserData = gUserData
                SendResponseToDatabase(creditCardChargeList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, creditCardChargeList.First().TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' For the no-match message a warning is written first, and the error entry and
                ' NewError below still follow.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "CreditCardCharge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database CreditCardCharge Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Private Sub DeleteRecords(_tempCreditCardCharge As CreditCardCharge)
        Try

            ' Trial mode returns before any request is sent, so no counter, list entry, operation
            ' field or NewError record is produced.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteTxnRecordFromQB(_tempCreditCardCharge.TxnID, TableNameQB)
            ' The stored response appends gResponseQBError to gResponse, so QuickBooks error text
            ' is kept with the reply for this TxnID.
            gRequestXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gResponse & gResponseQBError))

            ' Success is judged here by status code "0", whereas add and modify judge it by
            ' severity and a non-empty response.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCreditCardCharge.TxnID, gMyName, False)
                If gRefreshDatabase Then

                    ' Removes the header row, then child rows keyed by the charge's TxnID; item
                    ' lines nested in a group are removed by that group's TxnLineID, hence the
                    ' extra loop over itemGroupLineRetList.
                    DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCharge.TxnID, False)
                    DeleteChildRecordFromDB("expenselineret", _tempCreditCardCharge.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempCreditCardCharge.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCharge.TxnID)
                    For Each itemGroupLineEach As ItemGroupLineRet In _tempCreditCardCharge.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", itemGroupLineEach.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCreditCardCharge.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CreditCardCharge. Record: " & _tempCreditCardCharge.TxnID & ". " & gStatusMessage, gMyName, False)
                ' On a failed delete the operation field is written only when
                ' gSetOperationFieldToResult is set, while add and modify failures below write it
                ' unconditionally.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the charge, then builds and sends an add request. With gRefreshDatabase set, it
    ''' replaces the local rows with what QuickBooks returns. Otherwise it only marks the operation
    ''' field.
    ''' </summary>
    Private Sub AddRecords(_tempCreditCardCharge As CreditCardCharge, _requestID As Integer)


        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim errorMessage As String = ""
            ' An empty string from the check means the record may be sent; any other text is the
            ' reason it is rejected.
            errorMessage = _tempCreditCardCharge.CheckBeforeSend_AddRq()
            If errorMessage = "" Then
                ' The request is assembled as header with _requestID, body, then footer, before
                ' NewSendRequest sends it.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from the body builder (which has logged and recorded the
                ' error) ends this record with no request sent and marks the row.
                errorMessage = _tempCreditCardCharge.BuildXml_AddRq()
                If errorMessage <> "" Then
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                    End If
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult set here is provisional: a non-empty gResponseQBError forces
                ' "Error" even when the severity is not, and later branches overwrite it.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gResponse))

                ' Both parts are always evaluated; an empty response counts as a failure even
                ' without an error severity. Like deletes, adds are counted only on success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' The local rows under the old TxnID are cleared before the add reply is
                    ' written. The operation field then uses the TxnID parsed from the reply,
                    ' which is the one QuickBooks returned.
                    If gRefreshDatabase Then
                        'this one sends commands to the database
                        DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCharge.TxnID, False)
                        DeleteChildRecordFromDB("expenselineret", _tempCreditCardCharge.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempCreditCardCharge.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCharge.TxnID)
                        For Each itemGroupLineEach As ItemGroupLineRet In _tempCreditCardCharge.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", itemGroupLineEach.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Second One fills up the database
                        creditCardChargeList = New List(Of CreditCardCharge)
                        ' Parses the add reply with flags True, False, unlike the False, True used
                        ' for modify replies.
                        WalkCreditCardChargeQueryRs(creditCardChargeList, gResponse, True, False)
                        creditCardChargeList.First().UserData = gUserData
                        SendResponseToDatabase(creditCardChargeList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, creditCardChargeList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row is marked "Added" under the TxnID it
                        ' was sent with, and only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                        End If
                    End If
                Else
                    ' Unlike the validation branch, this QuickBooks failure path writes "Error" to
                    ' the operation field regardless of gSetOperationFieldToResult.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CreditCardCharge. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' No reply exists here, so the validation message is stored in the response list
                ' in place of a QuickBooks response.
                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, errorMessage))

                glog.LogEntry(gError, "CreditCardCharge table. TxnID: " & _tempCreditCardCharge.TxnID & ". Error . " & errorMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", errorMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates and sends a modify request, rebuilding it whenever QuickBooks answers with status
    ''' 3200. On success the local row is refreshed from the reply or marked "Updated".
    ''' </summary>
    Private Sub ModRecords(_tempCreditCardCharge As CreditCardCharge, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim errorMessage As String = ""
            Dim ModErrorMessage As String = ""
            ModErrorMessage = _tempCreditCardCharge.CheckBeforeSend_ModRq()
            If ModErrorMessage = "" Then
' Each pass rebuilds the full request from the header onward, so an EditSequence changed after a
' 3200 reply is included in the next send.
Retry:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                errorMessage = _tempCreditCardCharge.BuildXml_ModRq()
                If errorMessage <> "" Then
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                    End If
                    Return
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                ' On 3200 the reply is parsed, and its first record's EditSequence replaces the
                ' local one before jumping back. Every further 3200 reply repeats this rebuild and
                ' send.
                If gStatusCode = "3200" Then
                    Dim ccList As New List(Of CreditCardCharge)
                    WalkCreditCardChargeQueryRs(ccList, gResponse, False, True)
                    _tempCreditCardCharge.EditSequence = ccList.First().EditSequence
                    GoTo Retry
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the final pass is recorded; requests answered with 3200 never reach these
                ' lists.
                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gResponse))

                ' Same non-short-circuit test as in AddRecords: both a non-error severity and a
                ' non-empty reply are required.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    ' Unlike AddRecords, no local rows are deleted first; the parsed reply goes
                    ' straight to SendResponseToDatabase.
                    If gRefreshDatabase Then
                        creditCardChargeList = New List(Of CreditCardCharge)
                        WalkCreditCardChargeQueryRs(creditCardChargeList, gResponse, False, True)
                        creditCardChargeList.First().UserData = gUserData
                        SendResponseToDatabase(creditCardChargeList)
                        SetOperationFieldTxnID(TableNameDB, creditCardChargeList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: CreditCardCharge. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCharge.TxnID, ModErrorMessage))
                glog.LogEntry(gError, "CreditCardCharge table. TxnID: " & _tempCreditCardCharge.TxnID & ". Error . " & ModErrorMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCharge.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", ModErrorMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditCardCharge table. TxnID:" & _tempCreditCardCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the configured database type, and Azure shares the SQL Server routine. A type
    ''' not listed writes nothing. Exceptions are only logged, with no NewError, so callers go on to
    ''' set their operation result as if the write succeeded.
    ''' </summary>
    Private Sub SendResponseToDatabase(_creditCardChargeList As List(Of CreditCardCharge))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_creditCardChargeList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_creditCardChargeList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_creditCardChargeList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_creditCardChargeList)
                Case DatabaseType.Oracle
                    OraclePopulate(_creditCardChargeList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending CreditCardCharge Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

End Class
