' Sends one refund credit card record at a time to QuickBooks as an add or delete request, then
' reports the outcome through events, log entries, error records and the operation field of the
' database row. Both senders keep request and response XML pairs in the shared lists, keyed by
' TxnID. They read and set global state such as gCancel, gStatusCode, gStatusSeverity, gResponse
' and gOperationResult. AddRecords needs a fixed order: validate, build header, body and footer,
' send, read the attributes, and only then refresh the database. SendResponseToDatabase sends the
' parsed response rows to the populate routine for the configured database type.
Imports System.Data.Odbc
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Partial Public Class ARRefundCreditCards

#Region "events"
#End Region

#Region "Add Records"

    ''' <summary>
    ''' Deletes one record in QuickBooks and, if gRefreshDatabase is set, removes its local row and
    ''' child rows. Nothing is returned, so callers learn the outcome only from the global counters,
    ''' events, log and error records.
    ''' </summary>
    Private Sub DeleteRecords(_tempARRefundCreditCard As ARRefundCreditCard)
        Try
            'cannot delete on trial mode
            If gIsTrialMode Then
                ' The trial check comes before the status event and the cancel check, so in trial
                ' mode no request is sent and nothing is added to the XML lists.
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The request and response pairs are stored whether or not the delete succeeded. The
            ' stored response joins the raw response and any QuickBooks error text.
            DeleteTxnRecordFromQB(_tempARRefundCreditCard.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gResponse & gResponseQBError))

            ' Only the status code "0" counts as success, and any other value, even an empty one,
            ' takes the error branch.
            If gStatusCode = "0" Then
                ' Progress is reported against gRecordDeleteCount. For example, after the third
                ' success of ten, RecordEvent gets (3, 10).
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempARRefundCreditCard.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    ' The parent row goes first, then its appliedtotxnret rows by the parent
                    ' TxnID, then the linkedtxnret rows for each TxnID in the in-memory
                    ' appliedToTxnRetList.
                    DeleteTxnRecordFromDB(TableNameDB, _tempARRefundCreditCard.TxnID, False)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempARRefundCreditCard.TxnID)
                    For Each _appliedToTxnRet As AppliedToTxnRet In _tempARRefundCreditCard.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", _appliedToTxnRet.TxnID) 'This is to delete any linked records if they occurred in the child record
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempARRefundCreditCard.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Error 
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ARRefundCreditCard. Record: " & _tempARRefundCreditCard.TxnID & ". " & gStatusMessage, gMyName, False)
                ' On failure the operation field is written only when gSetOperationFieldToResult
                ' is set, and the success path here never writes it.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception is logged and recorded through NewError. No status event is raised and
            ' gOperationResult is left unchanged.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ARRefundCreditCard table. TxnID:" & _tempARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one record to QuickBooks. _requestID goes into the request header, and on success the
    ''' local row can be rebuilt from the QuickBooks response.
    ''' </summary>
    Private Sub AddRecords(_tempARRefundCreditCard As ARRefundCreditCard, _requestID As Integer)
        Try
            Dim _myErrors As String = ""
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            _myErrors = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record can be sent. Any other
            ' text is used as the error and as the stored response.
            _myErrors = _tempARRefundCreditCard.CheckBeforeSend_AddRq()
            If _myErrors = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) marks the row as a failed add and ends the add here, before the footer
                ' is built and before any request is sent.
                _myErrors = _tempARRefundCreditCard.BuildXml_AddRq
                If _myErrors <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, _myErrors))
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The built XML is sent and the raw response kept in gResponse, which
                ' GetAttributesFromAddRs then reads to set the status globals.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' Captured QuickBooks error text forces "Error", and otherwise the severity
                ' becomes the provisional result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gResponse))
                ' Success means a severity other than "Error" together with a non-empty response,
                ' so a warning severity still counts as an add.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The old local rows are removed using the TxnID the record had before
                        ' sending. The replacement rows come from the QuickBooks response.
                        DeleteTxnRecordFromDB(TableNameDB, _tempARRefundCreditCard.TxnID, False)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempARRefundCreditCard.TxnID)
                        For Each _appliedToTxnRet As AppliedToTxnRet In _tempARRefundCreditCard.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", _appliedToTxnRet.TxnID) 'This is to delete any linked records if they occurred in the child record
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        ' The list is reset so only the parsed response is written. If parsing
                        ' yields no record, First throws and the outer Catch handles it.
                        aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                        WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, gResponse, True)
                        ' The current gUserData is copied onto the parsed record before it is
                        ' written to the database.
                        aRRefundCreditCardList.First.UserData = gUserData
                        SendResponseToDatabase(aRRefundCreditCardList)
                        gOperationResult = "Added"
                        ' "Added" replaces the severity set earlier. The operation field is keyed
                        ' by the TxnID from the response, not the one sent.
                        SetOperationFieldTxnID(TableNameDB, aRRefundCreditCardList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                        End If
                    End If
                Else
                    'Error Adding Record
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ARRefundCreditCard. " & gStatusMessage, gMyName, False)
                    ' Unlike the delete error path, this one writes the operation field whatever
                    ' gSetOperationFieldToResult holds.
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' No header or body was built for this record in this branch, so the stored
                ' request is whatever GetXmlRequest returns at this point.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempARRefundCreditCard.TxnID, _myErrors))
                glog.LogEntry(gError, "ARRefundCreditCard table. TxnID: " & _tempARRefundCreditCard.TxnID & ". Error . " & _myErrors, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempARRefundCreditCard.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", _myErrors, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ARRefundCreditCard table. TxnID:" & _tempARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Azure shares the SQL Server path. Any other DbType writes nothing. Failures here are only
    ''' logged, with no NewError entry.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _aRRefundCreditCardList As List(Of ARRefundCreditCard))
        Try
            ' Database types other than the five listed match no case, so nothing is written and
            ' no error is logged.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_aRRefundCreditCardList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_aRRefundCreditCardList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_aRRefundCreditCardList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_aRRefundCreditCardList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_aRRefundCreditCardList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ARRefundCreditCard Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region

End Class
