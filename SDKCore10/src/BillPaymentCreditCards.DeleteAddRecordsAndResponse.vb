' Sends bill payments made by credit card to QuickBooks one record at a time, as deletions or
' additions, and keeps the local database in step with each outcome. Both routines work through
' shared globals: the XML builder's current request, gResponse, the gStatus fields, the per-record
' request and response lists, the counters, and gOperationResult, which SetOperationFieldTxnID
' writes back to the row. After a successful add with gRefreshDatabase set, the local rows are
' deleted. The returned record is then parsed and passed to SendResponseToDatabase, which picks a
' writer by database type. Failures are logged and recorded through NewError rather than thrown to
' the caller.
Imports System.Xml
Imports System.Data.Odbc
Imports System.Runtime.InteropServices
Imports Enumerations
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BillPaymentCreditCards

#Region "Events"

#End Region

#Region "Delete Records"
    ''' <summary>
    ''' Deletes record from QuickBooks after request is sent
    ''' </summary>
    ''' <param name="_tempBillPaymentCreditCard"></param>
    ''' <remarks></remarks>
    Private Sub DeleteRecords(ByVal _tempBillPaymentCreditCard As BillPaymentCreditCard)
        Try

            ' The trial check comes before any status event or request, so in trial mode nothing
            ' is sent and no counter or list changes.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' Cancelling here exits before the request is built, leaving the request and response
            ' lists and the counters untouched.
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            ' DeleteTxnRecordFromQB is relied on to leave the builder's request and gResponse,
            ' gResponseQBError and gStatusCode set for this record. The next two lines record that
            ' request and response under the TxnID whether or not the delete succeeded.
            DeleteTxnRecordFromQB(_tempBillPaymentCreditCard.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gResponse & gResponseQBError))

            ' Only a status code of "0" counts as success; any other value goes to the error
            ' branch.
            If gStatusCode = "0" Then
                ' Successes are reported against the planned total, so the third success out of
                ' five raises RecordEvent(3, 5).
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBillPaymentCreditCard.TxnID, gMyName)

                If gRefreshDatabase Then
                    ' Local rows are removed only after QuickBooks confirms the delete. The
                    ' linkedtxnret keys come from the in-memory applied-transaction list, not from
                    ' the database.
                    DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCreditCard.TxnID) 'this can be in the AddrRq function also
                    For Each appliedToTxn As AppliedToTxnRet In _tempBillPaymentCreditCard.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", appliedToTxn.TxnID) 'this table already has data from the response itself
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBillPaymentCreditCard.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: BillPaymentCreditCard. Record: " & _tempBillPaymentCreditCard.TxnID & ". " & gStatusMessage, gMyName)
                ' On this error path the row's operation field is marked only when
                ' gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            ' The exception is logged and recorded here, not rethrown.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. BillPaymentCreditCard table. TxnID:" & _tempBillPaymentCreditCard.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "Add Records"

    '''<summary>
    ''' Adds a new record to QuickBooks.
    ''' </summary>
    ''' <param name="_tempBillPaymentCreditCard">Temporary object of BillPaymentCreditCard</param>
    Private Sub AddRecords(ByVal _tempBillPaymentCreditCard As BillPaymentCreditCard, ByVal _requestID As Integer)
        ' _requestID is used only by the header builder.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            Dim response1 As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record may be sent. Any other
            ' text is the error message that the outer Else records.
            response1 = _tempBillPaymentCreditCard.CheckBeforeSend_AddRq

            If response1 = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add here and marks the row as a failed add. This happens before
                ' the footer is written or any request is sent, with no counter change.
                response1 = _tempBillPaymentCreditCard.BuildXml_AddRq
                If response1 <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, response1))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest returns the response text. GetAttributesFromAddRs then sets the
                ' status globals that the following lines read.
                gResponse = gXmlBuilder.NewSendRequest() 'add record xml response
                GetAttributesFromAddRs(TableNameQB)
                ' This value for gOperationResult is provisional, because every later branch
                ' except the non-refresh success path with the flag off overwrites it.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gResponse))

                ' Both tests must pass, so a response whose severity is not "Error" still fails if
                ' gResponse is empty.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then

                        'only deletes records that are returned in the response xml
                        'this will avoid deleting records that you create on the database but do not send to QuickBooks.

                        DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                        ' Unlike the delete path, the add path also clears setcredit rows for each
                        ' applied transaction.
                        DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCreditCard.TxnID)
                        For Each appliedToTxn As AppliedToTxnRet In _tempBillPaymentCreditCard.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", appliedToTxn.TxnID)
                            DeleteChildRecordFromDB("setcredit", appliedToTxn.TxnID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        '**** Get the new record from QB with the result TxnID
                        billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                        ' The response is parsed into a fresh list. The first record parsed
                        ' carries gUserData into the database write.
                        WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, gResponse, True)
                        billPaymentCreditCardList.First.UserData = gUserData

                        'add the appliedToTxnAdd to a global list that can be used later in the addition list.
                        For Each appliedToTxn As AppliedToTxnRet In billPaymentCreditCardList.First.appliedToTxnRetList
                            ' Bill TxnIDs are collected both from the applied transactions and
                            ' from their linked transactions, so one bill can be added to
                            ' gTxnBillAppliedToTxnIDKEY more than once.
                            If appliedToTxn.TxnType = "Bill" Then gTxnBillAppliedToTxnIDKEY.Add(appliedToTxn.TxnID)
                            For Each linkedTxnItem As LinkedTxn In appliedToTxn.linkedTxnList
                                If linkedTxnItem.TxnType = "Bill" Then gTxnBillAppliedToTxnIDKEY.Add(linkedTxnItem.TxnID)
                            Next
                        Next

                        SendResponseToDatabase(billPaymentCreditCardList)
                        gOperationResult = "Added"
                        ' The field is set by the TxnID that QuickBooks returned, because the row
                        ' was rewritten from the response. Here it is set whether or not
                        ' gSetOperationFieldToResult is on.
                        SetOperationFieldTxnID(TableNameDB, billPaymentCreditCardList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the row keeps its own TxnID and is marked
                        ' only when the flag is on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: BillPaymentCreditCard. " & gStatusMessage, gMyName)
                    gOperationResult = "Error"
                    ' Unlike the precheck error path, this one sets the operation field whether
                    ' or not gSetOperationFieldToResult is on.
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' No XML was built for this record, so the request stored here is whatever the
                ' builder held from earlier.
                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCreditCard.TxnID, response1))
                glog.LogEntry(gError, "BillPaymentCreditCard table. TxnID: " & _tempBillPaymentCreditCard.TxnID & ". Error . " & response1, gMyName)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", response1, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Any exception, including one from parsing or writing the refreshed record, ends here
            ' with a log entry and an error record.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BillPaymentCreditCard table. TxnID:" & _tempBillPaymentCreditCard.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the database population of the Response from QuickBooks
    ''' </summary>
    ''' <param name="_billPaymentCreditCardList"></param>
    Private Sub SendResponseToDatabase(ByVal _billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        Try
            ' DbType values with no Case here write nothing and raise no error. SQLServer and
            ' Azure share one writer.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_billPaymentCreditCardList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.Oracle
                    OraclePopulate(_billPaymentCreditCardList)
            End Select
        Catch ex As Exception
            ' Writer failures are only logged and do not reach NewError, so AddRecords still marks
            ' the row "Added" after this returns.
            glog.LogEntry(gError, "Error Sending BillPaymentCreditCard Response to database. " & ex.Message, gMyName)
        End Try
    End Sub
#End Region

End Class
