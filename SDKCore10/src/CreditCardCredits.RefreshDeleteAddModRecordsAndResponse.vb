' Pushes single CreditCardCredit records between a database and QuickBooks by refreshing,
' deleting, adding or modifying one transaction per call. Each of the four operations checks the
' shared cancel flag, drives the shared XML builder and reads the outcome from shared globals such
' as gStatusCode, gStatusSeverity, gStatusMessage and gResponse. Add, modify and delete also
' append a request/response pair keyed by TxnID to gRequestXmlList and gResponseXmlList. On
' success, if gRefreshDatabase is set, the response is parsed back with
' WalkCreditCardCreditQueryRs and written by SendResponseToDatabase, which picks a routine by
' database type. Each method logs and records its own errors through NewError instead of letting
' exceptions reach the caller.
Imports Enumerations
Imports System.Xml
Partial Public Class CreditCardCredits

#Region "PUBLIC EVENTS"
#End Region

#Region "Refresh Records"
    ''' <summary>
    ''' Queries QuickBooks for the transaction identified by gIDKEYUpdating, not by the parameter's
    ''' TxnID. The parameter is read only in the exception log. The response replaces the matching
    ''' database row, and its operation field is set to "Refreshed".
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempCreditCardCredit As CreditCardCredit)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditCardCredit, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' VB's And evaluates both sides. Success needs a severity other than "Error" and a
            ' non-empty response, so an empty reply takes the error branch even if its severity is
            ' not "Error".
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                creditCardCreditList = New List(Of CreditCardCredit)
                WalkCreditCardCreditQueryRs(creditCardCreditList, gResponse, False, False)

                ' Only the first parsed record is used. If parsing yields nothing, First throws,
                ' and the Catch below logs it and records it with NewError.
                creditCardCreditList.First.UserData = gUserData
                Call SendResponseToDatabase(creditCardCreditList)
                gOperationResult = "Refreshed"
                Call SetOperationFieldTxnID(TableNameDB, creditCardCreditList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A not-found status adds a warning that explains the likely cause. The error
                ' entry and NewError below still run.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "CreditCardCredit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database CreditCardCredit Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            ' This log uses the parameter's TxnID, while the query itself used gIDKEYUpdating.
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. CreditCardCredit table. TxnID:" & _tempCreditCardCredit.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Delete Records"
    ''' <summary>
    ''' Deletes one transaction in QuickBooks and then, if gRefreshDatabase is set, removes its
    ''' database row and child line rows. In trial mode it returns at once with only a warning,
    ''' before any status event or cancel check.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempCreditCardCredit As CreditCardCredit)
        Try

            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempCreditCardCredit.TxnID, TableNameQB)
            ' The request/response pair is stored whether or not the delete succeeds. For delete,
            ' the stored response joins gResponse and gResponseQBError, so it keeps any QuickBooks
            ' error text.
            gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gResponse + gResponseQBError))

            ' Only status code "0" counts as a successful delete. Any other code goes to the error
            ' branch.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                ' Reports progress as the running count of deletions against the expected total in
                ' gRecordDeleteCount.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCreditCardCredit.TxnID, gMyName, False)
                If gRefreshDatabase = True Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCredit.TxnID, False)
                    ' Expense, item and item group lines are deleted by the parent TxnID. Item
                    ' lines that sit inside a group are keyed by the group line's TxnLineID, so
                    ' the loop below removes those for each group line held on the in-memory
                    ' record.
                    DeleteChildRecordFromDB("expenselineret", _tempCreditCardCredit.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempCreditCardCredit.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCredit.TxnID)
                    For Each _itemGroupLineRet As ItemGroupLineRet In _tempCreditCardCredit.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCreditCardCredit.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' QuickBooks has deleted the transaction here, but the database row and its
                    ' lines are left in place.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. " &
                        "Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CreditCardCredit. Record: " &
                    _tempCreditCardCredit.TxnID & ". " & gStatusMessage, gMyName, False)

                ' A failed delete writes "Error" to the operation field only when
                ' gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditCardCredit table. " &
                "TxnID:" & _tempCreditCardCredit.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Add Records"
    ''' <summary>
    ''' Validates the record, builds an add request (header with _requestID, body, footer), sends it
    ''' and sorts the result into three outcomes. Those are validation failure (no send), builder
    ''' failure (no send) and a sent request that QuickBooks accepted or rejected.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCreditCardCredit As CreditCardCredit, ByVal _requestID As Integer)
        Try
            Dim _body As String
            Dim _xml As String

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _xml = ""
            ' An empty string means the record passed validation. Otherwise the text is the error,
            ' and it is stored as the "response" for this TxnID in the branch at the end.
            _xml = _tempCreditCardCredit.CheckBeforeSend_AddRq
            If _xml = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _body = _tempCreditCardCredit.BuildXml_AddRq()

                ' A non-empty result means the builder failed (it has logged and recorded the
                ' error), so the row is marked as a failed add and nothing is sent.
                If _body <> "" Then
                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, _body))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    GoTo out
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                ' The header and body were written to gXmlBuilder above, and the footer closes the
                ' request. That order must hold before NewSendRequest sends it.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' This provisional result is overwritten with "Added" or "Error" in every branch
                ' below except a successful add when gRefreshDatabase and
                ' gSetOperationFieldToResult are both off.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gResponse))

                ' Only a successful add is counted and raises RecordEvent.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        ' The old row and its lines are removed under the database record's TxnID.
                        ' The parsed response is then written, and the operation field is set
                        ' under the TxnID in the response, which may differ from the one deleted.
                        DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCredit.TxnID, False)
                        DeleteChildRecordFromDB("expenselineret", _tempCreditCardCredit.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempCreditCardCredit.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCredit.TxnID)
                        For Each _itemGroupLineRet As ItemGroupLineRet In _tempCreditCardCredit.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        creditCardCreditList = New List(Of CreditCardCredit)
                        ' The two flags differ by caller: True, False here; False, True in
                        ' ModRecords; False, False in RefreshRecords.
                        WalkCreditCardCreditQueryRs(creditCardCreditList, gResponse, True, False)
                        creditCardCreditList.First.UserData = gUserData
                        SendResponseToDatabase(creditCardCreditList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, creditCardCreditList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the "Added" result is recorded only if
                        ' gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                        End If
                    End If
                Else
                    ' A rejected add always writes "Error" to the operation field, whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CreditCardCredit. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failed, so nothing was sent. The pair stored pairs whatever the
                ' builder currently holds with the validation message.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, _xml))
                glog.LogEntry(gError, "CreditCardCredit table. TxnID: " & _tempCreditCardCredit.TxnID &
                    ". Error . " & _xml, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                End If

                NewError(TableNameQB, "AddRecords", _xml, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
' Target of the GoTo taken after a builder failure. It skips all sending and result handling.
out:
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditCardCredit table. TxnID:" & _tempCreditCardCredit.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Modify Records"
    ''' <summary>
    ''' Follows the same flow as AddRecords, with one addition. When the modify response has status
    ''' 3200, the EditSequence is copied from that response into the record and the whole request is
    ''' rebuilt and resent.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCreditCardCredit As CreditCardCredit, ByVal _requestID As Integer)
        Try
            Dim _body As String
            Dim _xml As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _xml = ""
            _body = ""
            _xml = _tempCreditCardCredit.CheckBeforeSend_ModRq
            If _xml = "" Then
' The retry jumps back to the header, so the resent request is built from scratch with the updated
' EditSequence. No request/response pair is stored for the attempt that got 3200.
ReQuery:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                'ADD THE ROWS TO BODY XML
                _body = _tempCreditCardCredit.BuildXml_ModRq()

                ' A non-empty result means the builder failed (it has logged and recorded the
                ' error), so the row is marked as a failed modify and nothing is sent.
                If _body <> "" Then
                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, _body))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    GoTo out
                End If

                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)
                If gStatusCode = "3200" Then
                    Dim ItemTempList As New List(Of CreditCardCredit)
                    WalkCreditCardCreditQueryRs(ItemTempList, gResponse, False, True)
                    ' Only EditSequence is taken from the 3200 response. The other fields of the
                    ' record keep the database values being sent.
                    _tempCreditCardCredit.EditSequence = ItemTempList.First.EditSequence
                    GoTo ReQuery
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set before the refresh choice. In the refresh branch, the
                    ' operation field records it under the TxnID returned by QuickBooks.
                    gOperationResult = "Updated"
                    If gRefreshDatabase = True Then
                        creditCardCreditList = New List(Of CreditCardCredit)
                        WalkCreditCardCreditQueryRs(creditCardCreditList, gResponse, False, True)
                        creditCardCreditList.First.UserData = gUserData
                        SendResponseToDatabase(creditCardCreditList)
                        Call SetOperationFieldTxnID(TableNameDB, creditCardCreditList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a refresh, the field is written only when
                        ' gSetOperationFieldToResult is set, though gOperationResult already holds
                        ' "Updated".
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                        End If
                    End If
                Else
                    ' A rejected modify always writes "Error" to the operation field, as a
                    ' rejected add does.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: CreditCardCredit. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed before any request was built. The validation text is stored as
                ' the response, and "Error" is written only when gSetOperationFieldToResult is
                ' set.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCreditCardCredit.TxnID, _xml))
                glog.LogEntry(gError, "CreditCardCredit table. TxnID: " & _tempCreditCardCredit.TxnID &
                    ". Error . " & _xml, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)
                End If

                NewError(TableNameQB, "ModRecords", _xml, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
' Reached by GoTo when BuildXml_ModRq returns an error, skipping the send and any retry.
out:
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditCardCredit table. TxnID:" & _tempCreditCardCredit.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "DATABASE UPDATE"
    ''' <summary>
    ''' Writes the parsed records to the database routine matching gDatabaseSchema.DbType. Refresh,
    ''' add and modify all call it with a one-record list from WalkCreditCardCreditQueryRs.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _creditCardCreditList As List(Of CreditCardCredit))
        Try
            ' SQL Server and Azure share one populate routine. Any other DbType
            ' matches no case, and nothing is written, with no error raised.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_creditCardCreditList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_creditCardCreditList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_creditCardCreditList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_creditCardCreditList)
                Case DatabaseType.Oracle
                    OraclePopulate(_creditCardCreditList)
            End Select
        Catch ex As Exception
            ' Failures here are only logged, with no NewError. The caller goes on to set the
            ' operation field to "Refreshed", "Added" or "Updated" even if the write failed.
            glog.LogEntry(gError, "Error Sending CreditCardCredit Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region
End Class
