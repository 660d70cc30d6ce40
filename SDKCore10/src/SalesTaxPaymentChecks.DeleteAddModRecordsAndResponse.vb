' Sends one SalesTaxPaymentCheck at a time to QuickBooks as a delete, add or modify request, then
' mirrors the outcome into the local database. Each path checks the shared gCancel flag first. It
' builds the request on the shared gXmlBuilder and reads the outcome from shared globals such as
' gResponse, gStatusCode, gStatusSeverity, gStatusMessage and gResponseQBError rather than from
' return values. It then appends the request and response, keyed by TxnID, to gRequestXmlList and
' gResponseXmlList. On success with gRefreshDatabase set, local rows are rewritten, and for add
' and modify they are repopulated from the parsed response through SendResponseToDatabase.
' Failures go to NewError and the log, and the row's operation field is written by setting
' gOperationResult before calling SetOperationFieldTxnID.
Imports System.Xml

Partial Public Class SalesTaxPaymentChecks

#Region "Delete Records"
    ''' <summary>
    ''' Deletes one transaction by TxnID. Trial mode returns before any event is raised or request
    ''' sent. Progress is reported through RecordEvent as gRecordDeleted out of gRecordDeleteCount,
    ''' and the counter grows only on success.
    ''' </summary>
    Private Sub DeleteRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            Else
                ' The outcome of this call is read afterwards from the shared gResponse,
                ' gResponseQBError and gStatusCode, not from a return value.
                DeleteTxnRecordFromQB(_tempSalesTaxPaymentCheck.TxnID, TableNameQB)
                gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                ' The stored response joins gResponse and gResponseQBError, so a QuickBooks error
                ' text is kept alongside the raw response.
                gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse & gResponseQBError))
                ' Success here is judged only by status code "0", whereas the add and modify paths
                ' test gStatusSeverity and a non-empty gResponse.
                If gStatusCode = "0" Then
                    gRecordDeleted += 1
                    RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                    glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesTaxPaymentCheck.TxnID, gMyName, False)
                    if gRefreshDatabase then
                        ' The header row is removed first, then each child line row by its
                        ' TxnLineID. No repopulation follows, unlike the add and modify paths.
                        DeleteTxnRecordFromDB(TableNameDB, _tempSalesTaxPaymentCheck.TxnID, False)
                        For Each salesTaxPaymentCheckLineRet As SalesTaxPaymentCheckLineRet In _tempSalesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheckLineRet.TxnLineID)
                        Next
                        glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesTaxPaymentCheck.TxnID, gMyName, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    end if
                Else
                    ' On failure the operation field is set to "Error" only when
                    ' gSetOperationFieldToResult is on. The error itself is always recorded and
                    ' logged.
                    NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error deleting record. Table: SalesTaxPaymentCheck. Record: " & _tempSalesTaxPaymentCheck.TxnID & ". " & gStatusMessage, gMyName, False)
                    if gSetOperationFieldToResult then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                    end if
                    RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and recorded with NewError but not rethrown, so they never
            ' reach the caller. This applies to all three send methods.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
#Region "Add Records"
    ''' <summary>
    ''' Validation has two stages, CheckBeforeSend_AddRq and then BuildXml_AddRq. Each returns an
    ''' empty string to go on, or an error text that stops the send. _requestID is passed to the
    ''' request header.
    ''' </summary>
    Private Sub AddRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck, _requestID As Integer)
        Dim sResponse As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            Else
                sResponse = ""
                ' A non-empty result is treated as the error message. It is stored as the response
                ' for this TxnID in the outer Else branch.
                sResponse = _tempSalesTaxPaymentCheck.CheckBeforeSend_AddRq
                if sResponse = "" then
                    ' Header, body and footer must be built in this order on the shared
                    ' gXmlBuilder before NewSendRequest sends the request.
                    BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                    ' The same convention applies: an empty return means the request body was
                    ' built. Otherwise (BuildXml_AddRq has logged and recorded the error) nothing
                    ' is sent and the row is marked as a failed add.
                    sResponse = _tempSalesTaxPaymentCheck.BuildXml_AddRq()
                    if sResponse = "" then
                        BuildXmlTableFooterAddRq(TableNameQB)
                        gResponse = gXmlBuilder.NewSendRequest()
                        GetAttributesFromAddRs(TableNameQB)
                        ' gOperationResult first mirrors the outcome: "Error" if gResponseQBError
                        ' has text, otherwise the severity string itself. The success branch below
                        ' overwrites it with "Added".
                        If gResponseQBError <> "" Then
                            gOperationResult = "Error"
                        else
                            gOperationResult = gStatusSeverity
                        end if
                        gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse))

                        'Update DB
                        ' Only a success counts and raises RecordEvent. VB And evaluates both sides
                        ' here, which is harmless because both are plain string comparisons.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            gRecordAdded += 1
                            RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                            if gRefreshDatabase then
                                ' With gRefreshDatabase on, the local header and line rows for
                                ' this TxnID are deleted before the response is walked and written
                                ' back. This leaves the database holding the record as returned by
                                ' QuickBooks.
                                DeleteTxnRecordFromDB(TableNameDB, _tempSalesTaxPaymentCheck.TxnID, False)
                                For Each salesTaxPaymentCheckLineRet As SalesTaxPaymentCheckLineRet In _tempSalesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheckLineRet.TxnLineID)
                                Next
                                RaiseEvent StatusEvent("Record deleted on the database...")
                                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, gResponse, true, false)
                                ' First throws if the walk produced no record. The Catch below
                                ' would then log it as an add error even though the send already
                                ' succeeded. gUserData is copied onto the record so
                                ' SendResponseToDatabase writes it too.
                                salesTaxPaymentCheckList.First.UserData = gUserData
                                SendResponseToDatabase(salesTaxPaymentCheckList)
                                gOperationResult = "Added"
                                ' The operation field is set using the TxnID parsed from the
                                ' response, which is the row just written, rather than the TxnID
                                ' the record was sent with.
                                SetOperationFieldTxnID(TableNameDB, salesTaxPaymentCheckList.First.TxnID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            else
                                ' Without a refresh, the database changes only in the operation
                                ' field, and only when gSetOperationFieldToResult is on.
                                if gSetOperationFieldToResult then
                                    gOperationResult = "Added"
                                    SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                                end if
                            end if
                        Else
                            ' A rejected add always sets the operation field to "Error",
                            ' regardless of gSetOperationFieldToResult.
                            NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error adding record. Table: SalesTaxPaymentCheck. " & gStatusMessage, gMyName, False)
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                            RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                        End If
                    else
                        ' The response entry holds the BuildXml_AddRq error text in place of a
                        ' QuickBooks response. The operation field is set to "Error"
                        ' unconditionally here.
                        gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, sResponse))
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    end if
                else
                    ' The check failed before any request was built for this record. Its message
                    ' is stored as the response, and the operation field is set only when
                    ' gSetOperationFieldToResult is on.
                    gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, sResponse))
                    glog.LogEntry(gError, "SalesTaxPaymentCheck table. TxnID: " & _tempSalesTaxPaymentCheck.TxnID & ". Error . " & sResponse, gMyName, False)
                    if gSetOperationFieldToResult then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                    end if
                    NewError(TableNameQB, "AddRecords", sResponse, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                end if

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
#Region "Modify Records"
    ''' <summary>
    ''' Uses the same two-stage validation as AddRecords, but sends in a loop. When the status code
    ''' is 3200, the EditSequence is copied from the response into the record, and the request is
    ''' rebuilt and resent. Any other status leaves the loop. For example, a first send returning
    ''' 3200 and a second returning "0" ends with the second response as the result.
    ''' </summary>
    Private Sub ModRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck, _requestID As Integer)
        Dim sResponse As String
        Dim sCheck As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            Else
                sResponse = ""
                sCheck = ""
                sCheck = _tempSalesTaxPaymentCheck.CheckBeforeSend_ModRq
                if sCheck = "" then
                    Do
                        BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                        sResponse = _tempSalesTaxPaymentCheck.BuildXml_ModRq()
                        If sResponse = "" Then
                            BuildXmlTableFooterModRq(TableNameQB)
                            gResponse = gXmlBuilder.NewSendRequest()
                            GetAttributesFromModRs(TableNameQB)
                            ' The response is parsed with False, True as in the modify refresh
                            ' path. First throws if nothing was parsed, and the method's Catch
                            ' handles that.
                            If gStatusCode = "3200" Then
                                Dim salesTaxPaymentCheckListTemp As List(Of SalesTaxPaymentCheck) = New List(Of SalesTaxPaymentCheck)
                                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckListTemp, gResponse, False, True)
                                _tempSalesTaxPaymentCheck.EditSequence = salesTaxPaymentCheckListTemp.First.EditSequence
                            Else
                                Exit Do
                            End If
                        Else
                            ' If the request body cannot be built (BuildXml_ModRq has logged and
                            ' recorded the error), the row is marked as a failed modify and the
                            ' method returns without sending or counting.
                            gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, sResponse))
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                            RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                            Return
                        end if

                    Loop

                    ' Evaluated after the loop, so this reflects only the last send.
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    else
                        gOperationResult = gStatusSeverity
                    end if

                    ' Only the final request and response are appended. Loop passes that returned
                    ' 3200 add no entries.
                    gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse))

                    'Update DB
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                            gRecordUpdated += 1
                            RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                            ' Setting "Updated" here means the refresh path below writes that
                            ' value into the operation field.
                            gOperationResult = "Updated"

                        if gRefreshDatabase then
                            ' Unlike the add path, no local rows are deleted first. The parsed
                            ' record is handed straight to SendResponseToDatabase, and First
                            ' throws if the response held no record.
                            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                            WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, gResponse, False, True)
                            salesTaxPaymentCheckList.First.UserData = gUserData
                            SendResponseToDatabase(salesTaxPaymentCheckList)
                            SetOperationFieldTxnID(TableNameDB, salesTaxPaymentCheckList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        else
                            if gSetOperationFieldToResult then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                            end if
                        end if
                    Else
                        ' A rejected modify always sets the operation field to "Error", regardless
                        ' of gSetOperationFieldToResult.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error modifying record. Table: SalesTaxPaymentCheck. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                else
                    ' The check failed before any request was built. Its message is stored as the
                    ' response, and the operation field is set only when
                    ' gSetOperationFieldToResult is on.
                    gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, sCheck))
                    glog.LogEntry(gError, "SalesTaxPaymentCheck table. TxnID: " & _tempSalesTaxPaymentCheck.TxnID & ". Error . " & sCheck, gMyName, False)
                    if gSetOperationFieldToResult then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                    end if
                    NewError(TableNameQB, "ModRecords", sCheck, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                end if

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
#Region "Send XML response to db"
    ''' <summary>
    ''' Writes a parsed response list into the local database through the routine for the configured
    ''' engine. It is called from the add and modify refresh paths right after the list is parsed
    ''' from gResponse, and before the operation field is set.
    ''' </summary>
    Private Sub SendResponseToDatabase(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Try
            ' Azure shares the SQL Server path, and any other DbType writes nothing.
            ' Failures here are only logged and not passed to NewError, so the caller still goes
            ' on to set the operation field.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_salesTaxPaymentCheckList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_salesTaxPaymentCheckList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_salesTaxPaymentCheckList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_salesTaxPaymentCheckList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_salesTaxPaymentCheckList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesTaxPaymentCheck Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region
End Class
