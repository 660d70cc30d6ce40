' Sends one Charge at a time to QuickBooks as an add or a modify request, records the outcome in
' shared global state, and can rewrite the database copy from the response. Each path validates
' the charge first. It then builds the request XML through header, body and footer calls in that
' order and sends it with gXmlBuilder.NewSendRequest. GetAttributes* runs next, after which the
' code reads gStatusCode, gStatusSeverity, gStatusMessage and gResponseQBError. Request and
' response XML are appended to gRequestXmlList and gResponseXmlList keyed by TxnID, and the row is
' marked through gOperationResult and SetOperationFieldTxnID. When gRefreshDatabase is set, the
' response is parsed into chargeList and written back by SendResponseToDatabase.
Imports System.Data.OleDb
Imports System.Xml.XPath
'Imports Interop
Imports SDKDB10
Partial Public Class Charges
#Region "Variables"

#Region "Public Variables"

#End Region

#Region "Private constants"

#End Region

#Region "Events"

#End Region
#End Region

#Region "Public Methods"

#Region "QuickBooks Methods"


#Region "ADD"

    ''' <summary>
    ''' Adds one charge. Validation failures and send failures both log, call NewError and mark the
    ''' row, but an exception only logs and calls NewError, so the row's operation field is left as
    ''' it was.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCharge As Charge, ByVal _requestID As Integer)

        Try

            Dim errorMessage As String

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            ' The cancel flag is checked before any work, so a cancelled run returns without
            ' logging or marking this row.
            If gCancel Then

                RaiseEvent CancelEvent()

                Return

            End If

            errorMessage = ""

            ' An empty string means the charge passed validation; any text skips sending and takes
            ' the Else branch with that text as the reason.
            errorMessage = _tempCharge.CheckBeforeSend_AddRq

            If errorMessage = "" Then

                ' The header must be written before BuildXml_AddRq appends the body and
                ' BuildXmlTableFooterAddRq closes it; the request is only complete after all
                ' three.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the error)
                ' marks the row when gSetOperationFieldToResult is set, before the method leaves.
                errorMessage = _tempCharge.BuildXml_AddRq
                If errorMessage <> "" Then
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                    End If
                    Return
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest

                GetAttributesFromAddRs(TableNameQB)

                ' A QuickBooks error string takes priority; otherwise the severity text becomes
                ' the provisional result, which the branches below may overwrite with "Added" or
                ' "Error".
                If gResponseQBError <> "" Then

                    gOperationResult = "Error"

                Else

                    gOperationResult = gStatusSeverity

                End If

                gRequestXmlList.Add(Tuple.Create(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(Tuple.Create(_tempCharge.TxnID, gResponse))

                ' Success needs both a non-error severity and a non-empty response; an empty
                ' response counts as a failure even when severity is not "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Record Added

                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The old row and its linkedtxnret child rows are deleted by the TxnID the
                    ' charge was read with, then re-inserted from the response.
                    If gRefreshDatabase Then

                        'Delete record from DB
                        DeleteTxnRecordFromDB(TableNameDB, _tempCharge.TxnID, False)

                        DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                        RaiseEvent StatusEvent("Record deleted on the database...")

                        chargeList = New System.Collections.Generic.List(Of Charge)

                        ' First throws if the response yields no charge; the Catch then logs it
                        ' and the row is not marked.
                        WalkChargeQueryRs(chargeList, gResponse, True, False)
                        ' The caller's UserData is copied onto the parsed record so it is written
                        ' back with the refreshed row.
                        chargeList.First.UserData = gUserData

                        SendResponseToDatabase(chargeList)

                        gOperationResult = "Added"

                        ' The row is marked using the TxnID parsed from the response rather than
                        ' the one the charge was read with.
                        SetOperationFieldTxnID(TableNameDB, chargeList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else

                        ' Without a refresh, the row is only marked when
                        ' gSetOperationFieldToResult is set, whereas the refresh path above always
                        ' marks it.
                        If gSetOperationFieldToResult Then

                            gOperationResult = "Added"

                            SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)

                        End If

                    End If

                Else

                    ' Unlike the validation branch, a QuickBooks failure marks the row as "Error"
                    ' whatever gSetOperationFieldToResult holds.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Charge. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If

            Else
                gRequestXmlList.Add(Tuple.Create(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))
                ' The validation message is stored as the response, so this TxnID still gets one
                ' request entry and one response entry.
                gResponseXmlList.Add(Tuple.Create(_tempCharge.TxnID, errorMessage))
                glog.LogEntry(gError, "Charge table. TxnID: " & _tempCharge.TxnID & ". Error . " & errorMessage, gMyName, False)
                If gSetOperationFieldToResult Then

                    gOperationResult = "Error"

                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)

                End If

                NewError(TableNameQB, "AddRecords", errorMessage, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Modifies one charge. It follows the same flow as AddRecords, but it resends while QuickBooks
    ''' answers with status 3200 and refreshes the stored row without deleting it first.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCharge As Charge, ByVal _requestID As Integer)

        Try

            Dim errorMessage As String
            Dim errorMessage_BeforeSend_ModRq As String

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return

            End If

            errorMessage = ""
            errorMessage_BeforeSend_ModRq = ""

            errorMessage_BeforeSend_ModRq = _tempCharge.CheckBeforeSend_ModRq

            If errorMessage_BeforeSend_ModRq = "" Then

                ' Each pass rebuilds the whole request from the header. On 3200 the current
                ' EditSequence is read from the response and the request is resent; e.g. a stale
                ' sequence gets 3200, the next pass carries the returned sequence, and the loop
                ' ends once the code is anything else. It repeats for as long as each response
                ' carries 3200.
                Do

                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                    ' error) marks the row when gSetOperationFieldToResult is set, before the method
                    ' leaves.
                    errorMessage = _tempCharge.BuildXml_ModRq
                    If errorMessage <> "" Then
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                        End If
                        Return
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then

                        'QuickBooks error: The object has been modified...

                        Dim tempChargeList = New List(Of Charge)

                        ' Only EditSequence is taken from the parsed charge; the other fields of
                        ' _tempCharge are sent unchanged on the retry.
                        WalkChargeQueryRs(tempChargeList, gResponse, False, True)

                        _tempCharge.EditSequence = tempChargeList.First.EditSequence

                    End If

                Loop While gStatusCode = "3200"

                ' The result is judged only from the last response of the retry loop.
                If gResponseQBError <> "" Then

                    gOperationResult = "Error"

                Else

                    gOperationResult = gStatusSeverity

                End If

                gRequestXmlList.Add(Tuple.Create(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(Tuple.Create(_tempCharge.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' "Updated" is set before the refresh branch, so SetOperationFieldTxnID there
                    ' writes it; the add path sets "Added" only after repopulating.
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then

                        ' Unlike the add path, no rows are deleted before the parsed response is
                        ' written back.
                        chargeList = New System.Collections.Generic.List(Of Charge)

                        WalkChargeQueryRs(chargeList, gResponse, False, True)
                        chargeList.First.UserData = gUserData

                        SendResponseToDatabase(chargeList)

                        SetOperationFieldTxnID(TableNameDB, chargeList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else

                        If gSetOperationFieldToResult Then

                            gOperationResult = "Updated"

                            SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)

                        End If

                    End If

                Else
                    ' A failed modify marks the row as "Error" unconditionally, matching the add
                    ' path.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Charge. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                End If


            Else
                gRequestXmlList.Add(Tuple.Create(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))
                ' The validation message is saved as the response for this TxnID, mirroring the
                ' add path.
                gResponseXmlList.Add(Tuple.Create(_tempCharge.TxnID, errorMessage_BeforeSend_ModRq))
                glog.LogEntry(gError, "Charge table. TxnID: " & _tempCharge.TxnID & ". Error . " & errorMessage_BeforeSend_ModRq, gMyName, False)
                If gSetOperationFieldToResult Then

                    gOperationResult = "Error"

                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)

                End If

                NewError(TableNameQB, "ModRecords", errorMessage_BeforeSend_ModRq, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#End Region
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Exceptions are logged and swallowed here, so the caller goes on to mark the row. Database
    ''' types not listed below write nothing. SQLServer and Azure share the same populate
    ''' routine.
    ''' </summary>
    Private Sub SendResponseToDatabase(_chargeList As List(Of Charge))

        Try
            ' Each populate routine receives the whole list; both callers pass the charges parsed
            ' from a single response.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_chargeList)

                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_chargeList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_chargeList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_chargeList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_chargeList)
            End Select
        Catch ex As Exception
            ' Only a log entry is made here; no NewError call records this failure, unlike the add
            ' and modify paths.
            glog.LogEntry(gError, "Error Sending Charge Response to database. " & ex.Message, gMyName, False)
        End Try

    End Sub

#End Region

End Class
