' Sends one ReceivePayment at a time from the database to QuickBooks as an add, modify or delete
' request, then records what happened and can copy the result back into the local tables. Each
' operation checks the record, builds a request in gXmlBuilder (header, body, footer), sends it
' and then branches on shared status values such as gStatusCode, gStatusSeverity and
' gResponseQBError. Every attempt that reaches the send step appends a TxnID-keyed pair to
' gRequestXmlList and gResponseXmlList. When the send succeeds and gRefreshDatabase is set, the
' returned record is parsed and written through SendResponseToDatabase, which picks a populate
' routine by database type. Failures are logged, recorded with NewError and, depending on the
' path, written to the row's operation field.
Imports System.Data.OleDb
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKCore
Imports SDKDB10
Imports System.Data.Odbc

Partial Public Class ReceivePayments


    ''' <summary>
    ''' Adds one payment; _requestID only goes into the request header. Exceptions from any step are
    ''' caught at the bottom, logged and passed to NewError rather than thrown to the caller.
    ''' </summary>
    Private Sub AddRecords(_tempReceivePayment As ReceivePayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            ' A cancel leaves before validation, so nothing is added to the XML lists, counters or
            ' operation field for this record.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _response As String = ""

            ' An empty string means the record passed; any other text is the error message and
            ' takes the Else branch without sending anything.
            _response = _tempReceivePayment.CheckBeforeSend_AddRq()

            If _response = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result (the builder has logged and recorded the error) ends the
                ' call here, before anything is sent, and the row is marked like a failed add.
                _response = _tempReceivePayment.BuildXml_AddRq
                If _response <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _response))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                'Send Xml Request to QB
                gResponse = gXmlBuilder.NewSendRequest

                ' The branches below read the shared status values, not the response text, so this
                ' parse must sit between the send and those checks.
                GetAttributesFromAddRs(TableNameQB)

                ' QuickBooks error text forces "Error"; otherwise the severity string is stored
                ' unchanged, and the refresh path later overwrites it with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gResponse))

                'Refreshing database
                ' Only accepted sends are counted, so RecordEvent reports successes so far out of
                ' gRecordAddCount.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' receivePaymentList is a shared field; it is replaced here so that only
                        ' the record parsed from this response is written back.
                        receivePaymentList = New List(Of ReceivePayment)

                        WalkReceivePaymentQueryRs(receivePaymentList, gResponse, True, False)
                        ' First() throws if the response parsed to no records; the outer Catch
                        ' then logs an add error even though QuickBooks accepted the request.
                        receivePaymentList.First().UserData = gUserData
                        SendResponseToDatabase(receivePaymentList)

                        gOperationResult = "Added"
                        ' The operation field is marked with the TxnID parsed from the response.
                        ' After that the old local row, which is keyed by the record's original
                        ' TxnID, is removed together with its child rows.
                        SetOperationFieldTxnID(TableNameDB, receivePaymentList.First().TxnID)
                        RaiseEvent StatusEvent("Record added on the database...")
                        DeleteTxnRecordFromDB(TableNameDB, _tempReceivePayment.TxnID, False)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempReceivePayment.TxnID)

                        ' Child cleanup uses the in-memory appliedToTxnRetList, so linkedtxnret
                        ' and setcredit rows are only removed for applied-to lines that were
                        ' loaded into it.
                        For Each _childRec As AppliedToTxnRet In _tempReceivePayment.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", _childRec.TxnID)
                            DeleteChildRecordFromDB("setcredit", _childRec.TxnID)
                        Next

                        RaiseEvent StatusEvent("Record deleted on the database...")
                    Else
                        ' Without a refresh the local row stays, and only its operation field may
                        ' change.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                        End If
                    End If
                Else
                    ' QuickBooks rejected the add. The error records gStatusMessage, and the
                    ' operation field is always written here, unlike the validation failure below.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ReceivePayment. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' On a validation failure the validation message is stored where a response would
                ' go. The operation field is only written when gSetOperationFieldToResult is set.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _response))
                glog.LogEntry(gError, "ReceivePayment table. TxnID: " & _tempReceivePayment.TxnID & ". Error . " & _response, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _response, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ReceivePayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message(), gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies one payment. It follows the same flow as AddRecords but can resend the request with
    ''' a refreshed EditSequence, and it keeps the local row instead of deleting it.
    ''' </summary>
    Private Sub ModRecords(_tempReceivePayment As ReceivePayment, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _response As String = ""

            _response = _tempReceivePayment.CheckBeforeSend_ModRq()

            If _response = "" Then
' This is the jump target for the resend at status code 3200, so the whole request is rebuilt from
' the header each time.
DoLoop:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty result (the builder has logged and recorded the error) ends the
                ' call here, before anything is sent, and the row is marked like a failed modify.
                _response = _tempReceivePayment.BuildXml_ModRq()
                If _response <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _response))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)

                'Send Xml Request to QB
                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromModRs(TableNameQB)

                ' On status code 3200 the response is parsed for the current EditSequence, which
                ' is copied onto the record before the request is rebuilt and sent again. The loop
                ' repeats as long as each resend returns 3200, and only the last attempt reaches
                ' the XML lists.
                If gStatusCode = "3200" Then
                    Dim _tempList As New List(Of ReceivePayment)
                    WalkReceivePaymentQueryRs(_tempList, gResponse, False, True)
                    _tempReceivePayment.EditSequence = _tempList.First().EditSequence
                    GoTo DoLoop
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gResponse))

                'Refreshing database
                ' Only accepted sends are counted, so RecordEvent reports successes so far out of
                ' gRecordUpdateCount.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the refresh check and replaces the value chosen
                    ' above. Without a refresh it is only written to the row when
                    ' gSetOperationFieldToResult is set.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        receivePaymentList = New List(Of ReceivePayment)

                        ' The flags passed to the parser differ from AddRecords (False, True
                        ' here); the same pair is used for the EditSequence parse above.
                        WalkReceivePaymentQueryRs(receivePaymentList, gResponse, False, True)
                        receivePaymentList.First().UserData = gUserData
                        SendResponseToDatabase(receivePaymentList)

                        ' Unlike AddRecords, no local row is deleted. The refreshed record is
                        ' written back and the operation field is marked with the TxnID from the
                        ' response.
                        SetOperationFieldTxnID(TableNameDB, receivePaymentList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ReceivePayment. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, _response))
                glog.LogEntry(gError, "ReceivePayment table. TxnID: " & _tempReceivePayment.TxnID & ". Error . " & _response, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", _response, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ReceivePayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message(), gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one payment in QuickBooks and, if refresh is on, its local rows. The trial check
    ''' runs first, so in trial mode no status event fires, no cancel is checked and no XML is
    ''' recorded.
    ''' </summary>
    Private Sub DeleteRecords(_tempReceivePayment As ReceivePayment)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Success is judged only by gStatusCode, where "0" is the only success value, and not
            ' by gStatusSeverity as in the add and modify paths.
            DeleteTxnRecordFromQB(_tempReceivePayment.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gXmlBuilder.GetXmlRequest()))
            ' The response entry joins gResponse and gResponseQBError, so QuickBooks error text is
            ' kept next to any response body.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempReceivePayment.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempReceivePayment.TxnID, gMyName, False)

                If gRefreshDatabase Then
                    ' The cleanup order matches AddRecords: the payment row, then appliedtotxnret
                    ' by the payment TxnID, then linkedtxnret and setcredit by each applied-to
                    ' line's TxnID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempReceivePayment.TxnID, False)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempReceivePayment.TxnID)

                    For Each _childRec As AppliedToTxnRet In _tempReceivePayment.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", _childRec.TxnID)
                        DeleteChildRecordFromDB("setcredit", _childRec.TxnID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempReceivePayment.TxnID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' On success without a refresh, only this warning is logged; gOperationResult
                    ' and the operation field are left unchanged.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ReceivePayment. Record: " & _tempReceivePayment.TxnID & ". " & gStatusMessage, gMyName, False)
                ' A failed delete marks the row only when configured, so by default the local
                ' record keeps its previous operation value.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempReceivePayment.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ReceivePayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message(), gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes parsed records back to the configured database. Azure shares the SQL Server routine,
    ''' and any other DbType matches no case, so nothing is written.
    ''' </summary>
    Private Sub SendResponseToDatabase(_receivePaymentList As List(Of ReceivePayment))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_receivePaymentList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_receivePaymentList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_receivePaymentList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_receivePaymentList)
                Case DatabaseType.Oracle
                    OraclePopulate(_receivePaymentList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ReceivePayment Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
End Class
