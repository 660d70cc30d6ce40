' Adds one estimate to QuickBooks and then brings the local database in line with the result. The
' add request is built from a header, the estimate body and a footer, and is then sent. The
' request and response XML are logged under the estimate's TxnID. If the add succeeds, each custom
' field is written as a separate DataExt request against the new TxnID. When gRefreshDatabase is
' set, the old database rows are deleted and replaced by a fresh query of the new record. The
' steps share state through globals such as gResponse, gStatusSeverity, gOperationResult and
' gXmlBuilder, and each send overwrites gResponse.
Imports DataProcessingBlocks
Imports EDI.Constant
Imports System.Data.SqlClient
Imports Enumerations
Imports EDI.DB
Imports OnlineLogs

Partial Public Class Estimates

#Region "Events"
#End Region

#Region "Add Records"

    ''' <summary>
    ''' Add record in QuickBooks. 
    ''' </summary>
    ''' <param name="_tempEstimate">Estimate object.</param>
    ''' <param name="_requestID">Request ID.</param>
    Private Sub AddRecords(ByVal _tempEstimate As Estimate, ByVal _requestID As Integer)

        ' The outer Catch logs any exception and records it with NewError without rethrowing it.
        ' An empty estimate list at First, for example, ends up there.
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Cancellation is checked only here, before anything is sent. Once the add is under
            ' way, this sub does not check it again.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim strTxnID As String = ""
            Dim checkBeforeSend As String = ""

            ' An empty string means the estimate passed its pre-send checks. Any other text is the
            ' error message used by the Else branch at the end.
            checkBeforeSend = _tempEstimate.CheckBeforeSend_AddRq()

            If checkBeforeSend = "" Then

                ' The header, body and footer must be built in that order before NewSendRequest so
                ' that one complete request is sent.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result is error text, which BuildXml_AddRq has logged and recorded;
                ' the row is marked like a failed add, and the sub leaves before anything is sent
                ' for this estimate.
                Dim buildResult As String = _tempEstimate.BuildXml_AddRq()
                If buildResult <> "" Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                ' The same global gResponse is reused by every later send in this sub, so later
                ' reads see only the latest response.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                ' QuickBooks error text outranks the severity. For example, severity "Info" with
                ' non-empty gResponseQBError still yields "Error".
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The pair is stored before success is known, so failed adds also keep their
                ' request and response.
                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gResponse))

                ' Counts only adds that succeeded, just before RecordEvent reports them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The existing row and its child rows are removed first: linked transactions,
                    ' lines, line groups, and the lines nested under each group, which are keyed
                    ' by that group's TxnLineID.
                    If gRefreshDatabase Then

                        DeleteTxnRecordFromDB(TableNameDB, _tempEstimate.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempEstimate.TxnID)
                        DeleteChildRecordFromDB("estimatelineret", _tempEstimate.TxnID)
                        DeleteChildRecordFromDB("estimatelinegroupret", _tempEstimate.TxnID)

                        For Each estimateLineGroupRet As EstimateLineGroupRet In _tempEstimate.estimateLineGroupRetList
                            DeleteChildRecordFromDB("estimatelineret", estimateLineGroupRet.TxnLineID)
                        Next

                        RaiseEvent StatusEvent("Record deleted on the database...")

                    End If

                    ' The add response is parsed again, and the TxnID that QuickBooks assigned to
                    ' the first estimate becomes the key for the custom fields and the refresh.
                    estimateList = New List(Of Estimate)
                    WalkEstimateQueryRs(estimateList, gResponse, True, False)

                    strTxnID = estimateList.First.TxnID

                    'Adding custom fields
                    CustomFieldsListMaker(_tempEstimate.CustomField1, _tempEstimate.CustomField2, _tempEstimate.CustomField3,
                                _tempEstimate.CustomField4, _tempEstimate.CustomField5, _tempEstimate.CustomField6,
                                _tempEstimate.CustomField7, _tempEstimate.CustomField8, _tempEstimate.CustomField9,
                                _tempEstimate.CustomField10, _tempEstimate.CustomField11, _tempEstimate.CustomField12,
                                _tempEstimate.CustomField13, _tempEstimate.CustomField14, _tempEstimate.CustomField15)

                    ' Local counter, so DataExt request IDs restart at 1 for each estimate. It is
                    ' also the custom field position, advanced once per field.
                    Dim dataExtRequestID As Integer = 0

                    ' A failing custom field is logged and skipped, and the remaining fields are
                    ' still sent. The Continue at the build check skips both the footer and the
                    ' send for that field.
                    For Each custom As String In gCustomFieldList

                        Try
                            dataExtRequestID = dataExtRequestID + 1
                            BuildXmlTableHeaderModRq("DataExt", dataExtRequestID)
                            Dim successExt As Boolean = BuildDataExtAdd(custom, dataExtRequestID, "", "", "", TableNameQB, strTxnID, "")
                            If Not successExt Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest
                            GetAttributesFromModRs("DataExt")

                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & custom, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & gStatusMessage & ". Custom Field: " & custom, gMyName, False)
                            End If

                            ' DataExt pairs are logged under the new TxnID, and the QuickBooks
                            ' error text is appended to the stored response.
                            gRequestXmlList.Add(Tuple.Create(strTxnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(strTxnID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", gStatusMessage & ". Custom Field: " & custom, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & gStatusMessage & ". Custom Field: " & custom, gMyName, False)
                            Continue For
                        End Try

                    Next

                    ' The new record is queried by its TxnID, gUserData is attached, and the
                    ' record is written back to the database. The operation field is then marked
                    ' "Added" against the TxnID returned by the query.
                    If gRefreshDatabase Then

                        SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, strTxnID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then

                            estimateList = New List(Of Estimate)
                            WalkEstimateQueryRs(estimateList, gResponse, False, False)
                            estimateList.First.UserData = gUserData
                            SendResponseToDatabase(estimateList)
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, estimateList.First.TxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Only this exact message adds a warning. The error entry and NewError
                            ' follow in every failed refresh.
                            If gStatusMessage = "A query request didn't find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Estimate   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' Without a refresh, the operation field is set only when
                        ' gSetOperationFieldToResult is on, and it keys on the TxnID the estimate
                        ' was loaded with.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                        End If
                    End If

                Else
                    ' This branch is reached when severity is "Error" or the response is empty,
                    ' and it always marks the row as "Error", whatever gSetOperationFieldToResult
                    ' says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Estimate. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Nothing was sent for this estimate. The request logged is whatever gXmlBuilder
                ' currently holds, and the check message stands in for the response.
                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, checkBeforeSend))
                glog.LogEntry(gError, "Estimate table. TxnID: " & _tempEstimate.TxnID & ". Error . " & checkBeforeSend, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", checkBeforeSend, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
