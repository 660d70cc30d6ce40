' Sends one edited estimate from the database to QuickBooks as a modify request, then writes its
' changed header and line custom fields as separate DataExt modify or delete requests keyed by the
' TxnID the response returns. Before sending, the estimate's lines are reconciled against a fresh
' query of the same TxnID, and after sending the estimate is queried again to read the line IDs
' QuickBooks assigned. Every step communicates through shared globals (gResponse, gStatusSeverity,
' gStatusCode, gStatusMessage, gXmlBuilder), which each send and parse call overwrites, so every
' check must follow directly after the call that set it. Each request/response pair is appended to
' gRequestXmlList and gResponseXmlList, and the outcome reaches the database row through
' gOperationResult and SetOperationFieldTxnID. When gRefreshDatabase is set, the final query is
' written back through SendResponseToDatabase, which picks a populate routine by database type.
Imports System.Runtime.InteropServices
Imports Enumerations

Partial Public Class Estimates

#Region "Modifying QuickBooks"


    ''' <summary>
    ''' Errors are logged with glog and NewError and never rethrown to the caller. _requestID only
    ''' goes into the modify request header, and _tempEstimate must carry the TxnID of an estimate
    ''' already in QuickBooks.
    ''' </summary>
    Private Sub ModRecords(_tempEstimate As Estimate, _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Checking the cancel flag before any request is built means a cancelled run sends
            ' nothing for this row.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim modifiedTxnID As String = ""
            Dim checkString As String = ""
            Dim additionalFields As Integer = 0

            Dim existingEstimateList As New List(Of Estimate)
            Dim estimateLineModRetList As New List(Of EstimateLineRet)
            Dim customFieldListCopy As New List(Of String)


            ' An empty result means the estimate passed validation; any other text is the message
            ' that the final Else branch logs and stores as the response.
            checkString = _tempEstimate.CheckBeforeSend_ModRq()
            If checkString = "" Then

                ' Queries the current copy of the estimate so its lines and custom fields can be
                ' compared with what is being sent.
                SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, _tempEstimate.TxnID)
                GetAttributes(TableNameQB)

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Lines that already exists in QB
                    WalkEstimateQueryRs(existingEstimateList, gResponse, False, False)
                    ' The outer loop runs over QuickBooks' lines, so kept lines follow QuickBooks'
                    ' order, not the database's. Example: QuickBooks has L1, L2 and the row sends
                    ' L2, L1, -1, X; the list becomes L1, L2, then the new line, and X is dropped.
                    For Each eL In existingEstimateList.First.estimateLineRetList
                        For Each newEL In _tempEstimate.estimateLineRetList
                            If eL.TxnLineID = newEL.TxnLineID Then
                                estimateLineModRetList.Add(newEL)
                            End If
                        Next
                    Next
                    'Lines that do not exist in QB
                    For Each newEL In _tempEstimate.estimateLineRetList
                        ' "-1" marks a line not yet in QuickBooks. These go after the existing
                        ' lines, and the positional TxnLineID lookup after the modify depends on
                        ' that order.
                        If newEL.TxnLineID = "-1" Then
                            estimateLineModRetList.Add(newEL)
                        End If
                        If newEL.CustomFieldsHaveData Then additionalFields += 1
                    Next

                    ' Replacing the list makes the request built below carry only the kept lines,
                    ' and estimateLineModRetList holds the same items for the line custom field
                    ' pass.
                    _tempEstimate.estimateLineRetList = estimateLineModRetList
                End If

                ' Each pass rebuilds the whole request. On status code 3200 the EditSequence is
                ' taken from the response and the request is sent again; any other code, success
                ' included, ends the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq (which has logged and recorded the
                    ' error) marks the row like a failed modify, and leaves the method before
                    ' anything is counted.
                    Dim buildMessage As String = _tempEstimate.BuildXml_ModRq()
                    If buildMessage <> "" Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                        Exit Sub
                    Else
                        BuildXmlTableFooterModRq(TableNameQB)

                        gResponse = gXmlBuilder.NewSendRequest()
                        GetAttributesFromModRs(TableNameQB)
                        If gStatusCode = "3200" Then
                            Dim estimateListRefresh As New List(Of Estimate)
                            WalkEstimateQueryRs(estimateListRefresh, gResponse, False, True)
                            ' Only the EditSequence changes between passes; the rest of
                            ' _tempEstimate is resent unchanged.
                            _tempEstimate.EditSequence = estimateListRefresh.First.EditSequence

                        Else
                            Exit Do
                        End If
                    End If
                Loop

                ' Any QuickBooks error text forces "Error"; otherwise the severity string itself
                ' becomes the operation result.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The pair is recorded whether or not the modify succeeded, keyed by the TxnID
                ' that was sent.
                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gResponse))
                ' Counts only modifies that succeeded, just before RecordEvent reports them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' estimateList is the class-level list; it is replaced here and again by each
                    ' later query.
                    estimateList = New List(Of Estimate)
                    WalkEstimateQueryRs(estimateList, gResponse, False, True)
                    ' The TxnID from the modify response keys every later DataExt request and log
                    ' entry.
                    modifiedTxnID = estimateList.First.TxnID

                    ' The header's new custom field values and the values from the pre-modify
                    ' query are compared slot by slot. counter is the index into the copied list
                    ' and, once incremented, the one-based slot number passed to the header
                    ' builders and BuildDataExtMod; if slot 3 differs, counter becomes 3 and field
                    ' 3 is written.
                    CustomFieldsListMaker(_tempEstimate.CustomField1, _tempEstimate.CustomField2, _tempEstimate.CustomField3, _tempEstimate.CustomField4, _tempEstimate.CustomField5, _tempEstimate.CustomField6, _tempEstimate.CustomField7, _tempEstimate.CustomField8, _tempEstimate.CustomField9, _tempEstimate.CustomField10, _tempEstimate.CustomField11, _tempEstimate.CustomField12, _tempEstimate.CustomField13, _tempEstimate.CustomField14, _tempEstimate.CustomField15)

                    Dim counter As Integer = 0
                    customFieldListCopy = CustomFieldsListCopier(existingEstimateList.First.CustomField1, existingEstimateList.First.CustomField2, existingEstimateList.First.CustomField3, existingEstimateList.First.CustomField4, existingEstimateList.First.CustomField5, existingEstimateList.First.CustomField6, existingEstimateList.First.CustomField7, existingEstimateList.First.CustomField8, existingEstimateList.First.CustomField9, existingEstimateList.First.CustomField10, existingEstimateList.First.CustomField11, existingEstimateList.First.CustomField12, existingEstimateList.First.CustomField13, existingEstimateList.First.CustomField14, existingEstimateList.First.CustomField15)

                    ' Equal values send nothing. A value of "Null" becomes a delete request, any
                    ' other value a modify request, and a request is sent only when
                    ' BuildDataExtMod returns True.
                    For Each newCF As String In gCustomFieldList
                        Dim counterBefore As Integer = counter
                        Try
                            If newCF = customFieldListCopy(counter) Then
                                counter += 1
                            Else
                                counter += 1
                                If newCF = "Null" Then
                                    BuildXmlTableHeaderDelRq("DataExt", counter)
                                Else
                                    BuildXmlTableHeaderModRq("DataExt", counter)
                                End If
                                If BuildDataExtMod(newCF, counter, "", "", "", TableNameQB, modifiedTxnID, "") Then
                                    If newCF = "Null" Then
                                        BuildXmlTableFooterDelRq("DataExt")
                                    Else
                                        BuildXmlTableFooterModRq("DataExt")
                                    End If

                                    gResponse = gXmlBuilder.NewSendRequest()

                                    If newCF = "Null" Then
                                        GetAttributesFromDelRs("DataExt")
                                    Else
                                        GetAttributesFromModRs("DataExt")
                                    End If
                                    ' A failed custom field is logged but leaves gOperationResult
                                    ' as the estimate modify set it.
                                    If gStatusSeverity = "Error" Then
                                        NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + newCF, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage + ". Custom Field: " + newCF, gMyName, False)
                                    End If
                                    gRequestXmlList.Add(Tuple.Create(modifiedTxnID, gXmlBuilder.GetXmlRequest))
                                    gResponseXmlList.Add(Tuple.Create(modifiedTxnID, gResponse + gResponseQBError))

                                End If
                            End If

                        Catch ex As Exception
                            ' Resetting counter to counterBefore + 1 keeps the next slot's number
                            ' aligned even when the exception came before the increment, for
                            ' example when the copied list is shorter than gCustomFieldList.
                            NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + newCF, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage + ". Custom Field: " + newCF, gMyName, False)
                            counter = counterBefore + 1
                        End Try
                    Next

                    'Lines
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, modifiedTxnID)
                    ' Queries the modified estimate to get the TxnLineIDs QuickBooks gave the new
                    ' lines and the custom field values each line now holds.
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        estimateList = New List(Of Estimate)
                        WalkEstimateQueryRs(estimateList, gResponse, False, False)
                        Dim currentEstimateLineRetInLoop As Integer = -1
                        Dim valueChangedBool As Boolean = False
                        Dim newLineBool As Boolean = False
                        If estimateList.Count > 0 Then
                            Dim newLineCheck As Integer = 0

                            For Each tempLine In estimateLineModRetList
                                If tempLine.TxnLineID = "-1" Then
                                    newLineBool = True
                                    ' newLineCheck counts every line in estimateLineModRetList,
                                    ' existing ones included, so a new line takes the TxnLineID at
                                    ' its own position in the queried estimate. Example: lines L1,
                                    ' L2, -1 give the third line the ID at index 2. This relies on
                                    ' QuickBooks returning lines in the order sent.
                                    tempLine.TxnLineID = estimateList.First.estimateLineRetList(newLineCheck).TxnLineID
                                Else
                                    newLineBool = False
                                End If
                                newLineCheck += 1
                                CustomFieldsListMaker(tempLine.CustomField1, tempLine.CustomField2, tempLine.CustomField3, tempLine.CustomField4, tempLine.CustomField5, tempLine.CustomField6, tempLine.CustomField7, tempLine.CustomField8, tempLine.CustomField9, tempLine.CustomField10, tempLine.CustomField11, tempLine.CustomField12, tempLine.CustomField13, tempLine.CustomField14, tempLine.CustomField15)
                                ' The copy starts empty and is filled only for an existing line
                                ' whose TxnLineID appears in the query. If no match is found, the
                                ' first index throws and the catch below logs each slot.
                                customFieldListCopy = New List(Of String)
                                If newLineBool = False Then
                                    For Each EL In estimateList.First.estimateLineRetList
                                        If EL.TxnLineID = tempLine.TxnLineID Then
                                            customFieldListCopy = CustomFieldsListCopier(EL.CustomField1, EL.CustomField2, EL.CustomField3, EL.CustomField4, EL.CustomField5, EL.CustomField6, EL.CustomField7, EL.CustomField8, EL.CustomField9, EL.CustomField10, EL.CustomField11, EL.CustomField12, EL.CustomField13, EL.CustomField14, EL.CustomField15)
                                        End If
                                    Next
                                End If
                                ' counterLine follows the same slot numbering as the header
                                ' counter.
                                Dim counterLine As Integer = 0

                                For Each nLCF As String In gCustomFieldList
                                    Dim counterLineBefore As Integer = counterLine
                                    Try
                                        ' On a new line a "Null" slot is skipped, since no stored
                                        ' value exists to delete.
                                        If newLineBool = True And nLCF = "Null" Then
                                            counterLine += 1
                                            Continue For
                                        Else
                                            ' The comparisons evaluate left to right, so this is
                                            ' true when nLCF is not "Null"; such slots on a new
                                            ' line go straight to the modify request below.
                                            If newLineBool = True And nLCF = "Null" = False Then
                                                counterLine += 1
                                            Else
                                                ' On an existing line an unchanged slot is skipped.
                                                ' A changed slot is first cleared with a delete
                                                ' request; when the new value is "Null" that delete
                                                ' is all, otherwise control falls through to write
                                                ' the new value. If building the delete fails, the
                                                ' slot is skipped without writing.
                                                If nLCF = customFieldListCopy(counterLine) Then
                                                    counterLine += 1
                                                    Continue For
                                                Else
                                                    valueChangedBool = True
                                                    counterLine += 1
                                                    BuildXmlTableHeaderDelRq("DataExt", counterLine)
                                                    If BuildDataExtMod("Null", counterLine, "", "", "", TableNameQB, modifiedTxnID, tempLine.TxnLineID) Then
                                                        BuildXmlTableFooterDelRq("DataExt")
                                                        gResponse = gXmlBuilder.NewSendRequest()
                                                        GetAttributesFromDelRs("DataExt")
                                                        If gStatusSeverity = "Error" Then
                                                            NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage + ". TxnLineID: " + tempLine.TxnLineID + " Value: " + nLCF, gIDKEYUpdating)
                                                            glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage + ". TxnLineID: " + tempLine.TxnLineID + ". Custom Field: " + nLCF, gMyName, False)
                                                        End If
                                                        gRequestXmlList.Add(Tuple.Create(modifiedTxnID, gXmlBuilder.GetXmlRequest))
                                                        gResponseXmlList.Add(Tuple.Create(modifiedTxnID, gResponse + gResponseQBError))
                                                        If nLCF = "Null" Then
                                                            Continue For
                                                        End If
                                                    Else
                                                        Continue For
                                                    End If
                                                End If
                                            End If
                                            ' Writes a new line's value or the replacement value
                                            ' of an existing line, following the same build, send,
                                            ' parse and record steps as the header fields.
                                            If nLCF = "Null" Then
                                                BuildXmlTableHeaderDelRq("DataExt", counterLine)
                                            Else
                                                BuildXmlTableHeaderModRq("DataExt", counterLine)
                                            End If

                                            If BuildDataExtMod(nLCF, counterLine, "", "", "", TableNameQB, modifiedTxnID, tempLine.TxnLineID) Then
                                                If nLCF = "Null" Then
                                                    BuildXmlTableFooterDelRq("DataExt")
                                                Else
                                                    BuildXmlTableFooterModRq("DataExt")
                                                End If

                                                gResponse = gXmlBuilder.NewSendRequest()

                                                If nLCF = "Null" Then
                                                    GetAttributesFromDelRs("DataExt")
                                                Else
                                                    GetAttributesFromModRs("DataExt")
                                                End If
                                                If gStatusSeverity = "Error" Then
                                                    NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage + ". TxnLineID: " + tempLine.TxnLineID + " Value: " + nLCF, gIDKEYUpdating)
                                                    glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage + ". TxnLineID: " + tempLine.TxnLineID + ". Custom Field: " + nLCF, gMyName, False)
                                                End If
                                                gRequestXmlList.Add(Tuple.Create(modifiedTxnID, gXmlBuilder.GetXmlRequest))
                                                gResponseXmlList.Add(Tuple.Create(modifiedTxnID, gResponse + gResponseQBError))

                                            End If
                                        End If
                                    Catch ex As Exception
                                        NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + nLCF, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage + ". TxnLineID: " + tempLine.TxnLineID + ". Custom Field: " + nLCF, gMyName, False)
                                        ' As in the header loop, this keeps later slot numbers
                                        ' aligned after an exception.
                                        counterLine = counterLineBefore + 1
                                    End Try
                                Next

                            Next
                        End If
                        ' With refresh on, the row is rewritten from a new query, stamped with
                        ' gUserData and marked "Updated" under the TxnID from the modify response,
                        ' even if some custom field requests failed. Without refresh, the row is
                        ' marked only when gSetOperationFieldToResult is set, under the TxnID that
                        ' was sent.
                        If gRefreshDatabase Then
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, modifiedTxnID)
                            GetAttributes(TableNameQB)
                            estimateList = New List(Of Estimate)
                            WalkEstimateQueryRs(estimateList, gResponse, False, False)
                            estimateList.First.UserData = gUserData
                            SendResponseToDatabase(estimateList)
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, modifiedTxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                            End If
                        End If

                        ' Records whatever request gXmlBuilder last built and the response
                        ' gResponse last held, from whichever call ran last.
                        gRequestXmlList.Add(Tuple.Create(modifiedTxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(modifiedTxnID, gResponse + gResponseQBError))
                    Else
                        ' This message text gets an extra warning before the error entry.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Estimate Table. " + gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' A failed or empty modify marks the row "Error" whether or not
                    ' gSetOperationFieldToResult is set, unlike the validation branch below.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Estimate. " + gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed, so nothing was sent. An empty request and the validation
                ' message are recorded as the pair.
                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, checkString))
                glog.LogEntry(gError, "Estimate table. TxnID: " + _tempEstimate.TxnID + ". Error . " + checkString, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", checkString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Any exception reaching here is logged only; gOperationResult and the row's operation
            ' field are not updated in this path.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Estimate table. TxnID:" + _tempEstimate.TxnID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Writes the queried estimates with the populate routine for the configured database. Azure
    ''' shares the SQL Server routine, and a DbType not listed writes nothing. Exceptions are logged
    ''' and not rethrown, so the refresh step that calls this still marks the row "Updated" when the
    ''' write fails.
    ''' </summary>
    Private Sub SendResponseToDatabase(_estimateList As List(Of Estimate))
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_estimateList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_estimateList)

                Case DatabaseType.Azure
                    SQLServerPopulate(_estimateList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_estimateList)

                Case DatabaseType.Oracle
                    OraclePopulate(_estimateList)

            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Estimate Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub

End Class
