' Sends one bill payment check at a time to QuickBooks as a delete, add or modify, and can mirror
' the result into the local database. Each step communicates through shared globals such as
' gStatusCode, gStatusSeverity, gStatusMessage, gResponse, gResponseQBError and gOperationResult,
' so the order of header build, body build, footer, send and attribute parsing must be kept. Each
' attempt that reaches a send or a validation failure appends its request and response XML, keyed
' by TxnID, to gRequestXmlList and gResponseXmlList. After a successful add or modify with refresh
' on, the QuickBooks reply is parsed into billPaymentCheckList and written back through
' SendResponseToDatabase, which chooses a populate routine by database type.
Imports Enumerations
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BillPaymentChecks

    Private Sub DeleteRecords(_tempBillPaymentCheck As BillPaymentCheck)
        Try
            ' In trial mode the delete stops after one warning, before any cancel check,
            ' QuickBooks call, list entry or counter change.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' A cancel is honoured only before the QuickBooks call, so a delete that has started
            ' always runs to its result.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If


            ' The outcome is read afterwards from gStatusCode, so nothing may reset that global
            ' between this call and the check below.
            Module_SDKCore.DeleteTxnRecordFromQB(_tempBillPaymentCheck.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
            ' The stored response joins gResponse and gResponseQBError, so QuickBooks error text
            ' stays with the reply.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gResponse + gResponseQBError))

            ' Only status code "0" counts as a successful delete. Any other code goes to the error
            ' branch, even one that is only a warning.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBillPaymentCheck.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    ' The local header row is removed by TxnID, then applied-to children keyed by
                    ' the check's TxnID. Linked children are keyed by each applied-to entry's own
                    ' TxnID, so appliedToTxnRetList must still hold the record's entries.
                    DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCheck.TxnID, False)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCheck.TxnID)
                    For Each tempAppliedToTxnRet As AppliedToTxnRet In _tempBillPaymentCheck.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", tempAppliedToTxnRet.TxnID)
                    Next tempAppliedToTxnRet
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBillPaymentCheck.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: BillPaymentCheck. Record: " & _tempBillPaymentCheck.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The operation field is written on a failed delete only when
                ' gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception is logged and recorded as an error, but no request or response entry
            ' and no status event are added for it.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. BillPaymentCheck table. Record: " & _tempBillPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    Private Sub AddRecords(_tempBillPaymentCheck As BillPaymentCheck, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim returnedValue As String
            'Exit if record has parsing error
            returnedValue = ""
            ' An empty string means the record passed its pre-send checks. Any other text is the
            ' reason it failed and is used as the response on the else branch.
            returnedValue = _tempBillPaymentCheck.CheckBeforeSend_AddRq
            If returnedValue = "" Then
                ' _requestID is placed in the request header so each record's request can be told
                ' apart.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result (the builder has logged and recorded the error) ends the add
                ' here, before any request is sent, and marks the row as a failed add.
                returnedValue = _tempBillPaymentCheck.BuildXml_AddRq
                If returnedValue <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, returnedValue))
                    ' Unlike the pre-check failure path, this marks the row as failed whether or
                    ' not gSetOperationFieldToResult is set.
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If


                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest returns the raw reply. GetAttributesFromAddRs runs before the
                ' checks below, which read the status globals after it.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' Any QuickBooks error text forces "Error". Otherwise the severity text itself
                ' becomes the provisional result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gResponse))

                ' Success needs both a severity other than "Error" and a non-empty reply, so an
                ' empty reply is treated as a failure.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' Old local rows, including set-credit children per applied-to TxnID, are
                        ' removed by the local TxnID before the reply is written, so the refreshed
                        ' record does not sit beside a stale copy.
                        DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCheck.TxnID, False)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCheck.TxnID)
                        For Each tempAppliedToTxnRet As AppliedToTxnRet In _tempBillPaymentCheck.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", tempAppliedToTxnRet.TxnID)
                            DeleteChildRecordFromDB("setcredit", tempAppliedToTxnRet.TxnID)
                        Next tempAppliedToTxnRet
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        billPaymentCheckList = New List(Of BillPaymentCheck)
                        WalkBillPaymentCheckQueryRs(billPaymentCheckList, gResponse, True, False)
                        ' First() throws when the reply holds no record. The outer Catch then logs
                        ' it, and the row's operation field is not updated.
                        billPaymentCheckList.First().UserData = gUserData
                        SendResponseToDatabase(billPaymentCheckList)

                        ' "Added" replaces the severity set earlier. The field is written against
                        ' the TxnID QuickBooks returned, because the refreshed row now carries
                        ' that ID.
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, billPaymentCheckList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without refresh the added counter still rises, but the row is marked
                        ' only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: BillPaymentCheck. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' On a pre-check failure nothing is sent, and the check's message is stored as the
                ' response for this TxnID.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, returnedValue))
                glog.LogEntry(gError, "BillPaymentCheck table. TxnID: " & _tempBillPaymentCheck.TxnID & ". Error . " & returnedValue, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", returnedValue, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BillPaymentCheck table. " &
                          "Record: " & _tempBillPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Private Sub ModRecords(_tempBillPaymentCheck As BillPaymentCheck, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim returnedValue As String
            Dim returnedValueMod As String
            'Exit if record has parsing error
            returnedValue = ""
            returnedValueMod = ""
            returnedValueMod = _tempBillPaymentCheck.CheckBeforeSend_ModRq
            If returnedValueMod = "" Then
' This label is the retry point. Jumping back rebuilds the whole request from the header, so every
' build step runs again with the updated record.
ModifyRecord:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty result (the builder has logged and recorded the error) ends the
                ' modify here, before any request is sent, and marks the row as a failed modify.
                returnedValue = _tempBillPaymentCheck.BuildXml_ModRq
                If returnedValue <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, returnedValue))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)
                ' On status "3200" the reply is parsed for the record's current EditSequence,
                ' which is copied onto the record before the request is resent. This repeats as
                ' long as each reply returns that code.
                If gStatusCode = "3200" Then
                    Dim tempRecordList As New List(Of BillPaymentCheck)
                    WalkBillPaymentCheckQueryRs(tempRecordList, gResponse, False, True)
                    ' If the reply holds no record, First() throws and the outer Catch ends the
                    ' modify.
                    _tempBillPaymentCheck.EditSequence = tempRecordList.First.EditSequence
                    GoTo ModifyRecord
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the refresh, so the operation field written below
                    ' records that value rather than the severity.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        ' Unlike the add, no local rows are deleted first. The parsed reply goes
                        ' straight to the populate routine.
                        billPaymentCheckList = New List(Of BillPaymentCheck)
                        WalkBillPaymentCheckQueryRs(billPaymentCheckList, gResponse, False, True)
                        billPaymentCheckList.First().UserData = gUserData
                        SendResponseToDatabase(billPaymentCheckList)
                        SetOperationFieldTxnID(TableNameDB, billPaymentCheckList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without refresh the updated counter still rises, but the row is marked
                        ' only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: BillPaymentCheck. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' As in the add, a failed pre-check sends nothing and stores the check's message
                ' as the response text.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBillPaymentCheck.TxnID, returnedValueMod))
                glog.LogEntry(gError, "BillPaymentCheck table. TxnID: " & _tempBillPaymentCheck.TxnID & ". " &
                              "Error . " & returnedValueMod, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", returnedValueMod, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. BillPaymentCheck table." &
                          "Record: " & _tempBillPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions here are only logged and not passed to NewError. Callers therefore go on to set
    ''' the operation field even when the write failed.
    ''' </summary>
    Private Sub SendResponseToDatabase(_billPaymentCheckList As List(Of BillPaymentCheck))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_billPaymentCheckList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billPaymentCheckList)

                ' Azure uses the same populate routine as SQL Server. A database type with no case
                ' here writes nothing.
                Case DatabaseType.Azure
                    SQLServerPopulate(_billPaymentCheckList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_billPaymentCheckList)

                Case DatabaseType.Oracle
                    OraclePopulate(_billPaymentCheckList)

            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending BillPaymentCheck Response to database. " & ex.Message, gMyName, False)

        End Try


    End Sub

End Class
