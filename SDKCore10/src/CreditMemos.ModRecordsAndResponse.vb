' Pushes one database credit memo to QuickBooks as a modify request, then brings header and line
' custom fields into line with DataExt delete and modify requests, and can refresh the database
' copy afterwards. The flow runs: validate, query the current QuickBooks record to filter lines,
' build and send the modify (retrying on stale objects), log the exchange, sync header custom
' fields, re-query and sync line custom fields, then refresh through SendResponseToDatabase. Every
' step talks through shared globals such as gResponse, gStatusCode, gStatusSeverity, gXmlBuilder
' and gCustomFieldList, which each call overwrites and the next reads. Because of this, the order
' of calls inside each step cannot be changed.
Imports Enumerations
Imports SDKDB10
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Linq
Imports System.Collections.Generic

Partial Public Class CreditMemos

    ''' <summary>
    ''' The outcome is not returned. It is reported through gOperationResult,
    ''' SetOperationFieldTxnID, the status and record events, NewError and the log. _requestID only
    ''' feeds the request header of the main modify.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempCreditMemo As CreditMemo, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Cancellation is checked once, before any work. A cancel raised later does not stop
            ' this record.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim tempTxnID As String
            Dim gResponseError As String
            tempTxnID = ""
            gResponseError = ""
            Dim tempCount As Integer = 0
            Dim tempCreditMemo As New List(Of CreditMemo)
            Dim tempListOfLines As New List(Of CreditMemoLineRet)
            Dim tempCreditMemoList As New List(Of String)

            ' An empty string means the record passed validation. Any other text is the error
            ' message, and it is handled by the Else branch near the end.
            gResponseError = _tempCreditMemo.CheckBeforeSend_ModRq()
            If gResponseError = "" Then
                ' Fetches the current QuickBooks copy of the memo by TxnID. GetAttributes then
                ' sets gStatusSeverity and gResponse, which the next test reads.
                SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, _tempCreditMemo.TxnID)
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' tempCreditMemo.First holds the QuickBooks state before the modify. The
                    ' header custom-field comparison further down reads its values from here.
                    WalkCreditMemoQueryRs(tempCreditMemo, gResponse, False, False)
                    ' Keeps only database lines whose TxnLineID still exists in QuickBooks, in
                    ' QuickBooks' line order. Example: QuickBooks has A,B and the database has
                    ' B,C,A, so the result is A,B and C is not sent. A database line ID that
                    ' appears twice is added twice.
                    For Each tempQBLineItem In tempCreditMemo.First.creditMemoLineRetList
                        For Each tempDBLineItem In _tempCreditMemo.creditMemoLineRetList
                            If tempQBLineItem.TxnLineID = tempDBLineItem.TxnLineID Then
                                tempListOfLines.Add(tempDBLineItem)
                            End If
                        Next
                    Next 'For Each tempQBLineItem

                    ' A TxnLineID of "-1" marks a line not yet in QuickBooks. These lines are
                    ' appended after the matched ones, so the list holds existing lines first and
                    ' new lines last.
                    For Each tempDBLineItem In _tempCreditMemo.creditMemoLineRetList
                        If tempDBLineItem.TxnLineID = "-1" Then
                            tempListOfLines.Add(tempDBLineItem)
                        End If
                        If tempDBLineItem.CustomFieldsHaveData Then
                            tempCount = tempCount + 1
                        End If
                    Next

                    ' Replaces the line list so BuildXml_ModRq sends only the filtered lines. If
                    ' the query above failed or returned nothing, the database lines are left as
                    ' they were.
                    _tempCreditMemo.creditMemoLineRetList = tempListOfLines

                End If

                ' Each pass rebuilds the whole request so that a refreshed EditSequence goes into
                ' it. The loop has no retry limit and ends only when the status code is something
                ' other than 3200.
                Do  'WHILE the status code equals 3200 (Stale Object).

                    'Build Section -------------------------------------------------------------------------
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty result from BuildXml_ModRq ends the method here, and the record
                    ' is marked as a failed modify.
                    gResponseError = _tempCreditMemo.BuildXml_ModRq
                    If gResponseError <> "" Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Send Section ---------------------------------------------------------------------
                    gResponse = gXmlBuilder.NewSendRequest()

                    'Receive Section -----------------------------------------------------------------------------

                    GetAttributesFromModRs(TableNameQB)

                    ' On a stale object, the EditSequence is taken from the first memo in the
                    ' response. If the response holds no memo, First throws and the outer Catch
                    ' ends the method.
                    If gStatusCode = "3200" Then
                        Dim newtempCreditMemo As New List(Of CreditMemo)
                        WalkCreditMemoQueryRs(newtempCreditMemo, gResponse, False, True)
                        _tempCreditMemo.EditSequence = newtempCreditMemo.First.EditSequence
                    Else
                        Exit Do
                    End If

                Loop While gStatusCode = "3200"   'Check for Stale Object again.

                ' Any QuickBooks error text forces "Error". Otherwise the result is whatever
                ' severity the modify response reported.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The modify exchange is logged under the database TxnID whatever the outcome.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse))

                '************************************************************************************
                'Record Response and status, all other processing should occur before these lines.
                '************************************************************************************
                ' The update count, events, custom fields and line processing run only when the
                ' mod returned a response without an Error severity.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordUpdated is raised with gRecordUpdateCount as the total, so listeners
                    ' can show progress such as 3 of 10.
                    GlobalVariable.gRecordUpdated += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)
                    creditMemoList = New List(Of CreditMemo)
                    ' The TxnID read back from the modify response keys every later DataExt
                    ' request, re-query and log entry.
                    WalkCreditMemoQueryRs(creditMemoList, gResponse, False, True)
                    tempTxnID = creditMemoList.First.TxnID

                    'Data Ext processing.
                    'At the end of each add we process the Data Ext since DataExtHandlers need the newly added QB ID to work.
                    CustomFieldsListMaker(_tempCreditMemo.CustomField1, _tempCreditMemo.CustomField2, _tempCreditMemo.CustomField3, _tempCreditMemo.CustomField4, _tempCreditMemo.CustomField5, _tempCreditMemo.CustomField6, _tempCreditMemo.CustomField7, _tempCreditMemo.CustomField8, _tempCreditMemo.CustomField9, _tempCreditMemo.CustomField10, _tempCreditMemo.CustomField11, _tempCreditMemo.CustomField12, _tempCreditMemo.CustomField13, _tempCreditMemo.CustomField14, _tempCreditMemo.CustomField15)
                    ' customFieldCount serves two purposes. Before the increment it indexes the
                    ' QuickBooks value list, and after the increment it is the 1-based DataExt
                    ' number. Example: if the third value differs, the index is 2 and the request
                    ' goes out as DataExt 3.
                    Dim customFieldCount As Integer = 0
                    tempCreditMemoList = New List(Of String)
                    ' These comparison values come from the pre-modify query snapshot, not from
                    ' the modify response.
                    tempCreditMemoList = CustomFieldsListCopier(tempCreditMemo.First.CustomField1, tempCreditMemo.First.CustomField2, tempCreditMemo.First.CustomField3, tempCreditMemo.First.CustomField4, tempCreditMemo.First.CustomField5, tempCreditMemo.First.CustomField6, tempCreditMemo.First.CustomField7, tempCreditMemo.First.CustomField8, tempCreditMemo.First.CustomField9, tempCreditMemo.First.CustomField10, tempCreditMemo.First.CustomField11, tempCreditMemo.First.CustomField12, tempCreditMemo.First.CustomField13, tempCreditMemo.First.CustomField14, tempCreditMemo.First.CustomField15)

                    ' gCustomFieldList holds the database values loaded by CustomFieldsListMaker.
                    ' An unchanged value is skipped, "Null" produces a delete request, and any
                    ' other value produces a modify request.
                    For Each customFieldValue As String In gCustomFieldList
                        ' The starting index is saved so the Catch can move exactly one slot
                        ' forward and keep later fields aligned with their numbers.
                        Dim fieldStartCount As Integer = customFieldCount
                        Try
                            'LogicEvaluator to get around not sending the same values.
                            If customFieldValue = tempCreditMemoList(customFieldCount) Then
                                customFieldCount = customFieldCount + 1
                                Continue For
                            Else
                                customFieldCount = customFieldCount + 1
                            End If

                            If customFieldValue = "Null" Then
                                BuildXmlTableHeaderDelRq("DataExt", customFieldCount)
                            Else
                                BuildXmlTableHeaderModRq("DataExt", customFieldCount)
                            End If


                            ' When BuildDataExtMod returns False, nothing is sent for this field.
                            ' The index has already moved, so the next field keeps its correct
                            ' number.
                            If BuildDataExtMod(customFieldValue, customFieldCount, "", "", "", TableNameQB, tempTxnID, "") = False Then
                                Continue For
                            End If

                            If customFieldValue = "Null" Then
                                BuildXmlTableFooterDelRq("DataExt")
                            Else
                                BuildXmlTableFooterModRq("DataExt")
                            End If

                            ' The response overwrites gResponse, which from here on no longer
                            ' holds the memo modify response.
                            gResponse = gXmlBuilder.NewSendRequest()

                            If customFieldValue = "Null" Then
                                GetAttributesFromDelRs("DataExt")
                            Else
                                GetAttributesFromModRs("DataExt")
                            End If

                            ' A failed field is logged and the loop moves on, so one bad custom
                            ' field does not stop the others.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customFieldValue, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". Custom Field: " & customFieldValue, gMyName, False)
                            End If

                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempTxnID, gXmlBuilder.GetXmlRequest))

                            ' The response entry includes any QuickBooks error text, so failures
                            ' show in the stored response log.
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempTxnID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            ' The error reuses gStatusMessage from the last parsed response, which
                            ' may belong to an earlier request.
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customFieldValue, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". Custom Field: " & customFieldValue, gMyName, False)
                            customFieldCount = fieldStartCount + 1
                            Continue For
                        End Try
                    Next
                    'Line Section

                    'Start Line Managment Process-------------------------------------------------------------
                    'Request Section --------------------------------------------------------------------------
                    'Based on logic from sent list and QB List, 
                    'we can add, mod or delete line records with our information.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, tempTxnID)
                    ' Re-queries the modified memo so that newly assigned TxnLineIDs and the line
                    ' custom fields now in QuickBooks can be read.
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        creditMemoList = New List(Of CreditMemo)
                        WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)

                        Dim tempLineBreaker As Integer = -1
                        Dim eventCounter As Boolean = False
                        ' eventNewLineCounter is True while the current line was sent as new,
                        ' which changes how its custom fields are compared below.
                        Dim eventNewLineCounter As Boolean = False

                        'Break down Event based on line.
                        If creditMemoList.Count > 0 Then
                            Dim tempCount2 As Integer = 0
                            ' tempListOfLines holds the same line objects assigned to
                            ' _tempCreditMemo, so writing TxnLineID here updates that memo's lines
                            ' too.
                            For Each tempLine In tempListOfLines
                                If tempLine.TxnLineID = "-1" Then
                                    eventNewLineCounter = True
                                    ' The match is by position. tempCount2 counts every line in
                                    ' tempListOfLines, so with two existing lines and one new
                                    ' line, the new line takes the ID of the third QuickBooks
                                    ' line. This is outside the inner Try, so an index past the
                                    ' end ends the method through the outer Catch.
                                    tempLine.TxnLineID = creditMemoList.First.creditMemoLineRetList(tempCount2).TxnLineID
                                Else
                                    eventNewLineCounter = False
                                End If

                                tempCount2 = tempCount2 + 1

                                CustomFieldsListMaker(tempLine.CustomField1, tempLine.CustomField2, tempLine.CustomField3, tempLine.CustomField4, tempLine.CustomField5, tempLine.CustomField6, tempLine.CustomField7, tempLine.CustomField8, tempLine.CustomField9, tempLine.CustomField10, tempLine.CustomField11, tempLine.CustomField12, tempLine.CustomField13, tempLine.CustomField14, tempLine.CustomField15)
                                tempCreditMemoList = New List(Of String)
                                If eventNewLineCounter = False Then 'This will prevent any new line additions from having an issue with pulling new line data.
                                    ' If no QuickBooks line has this ID, tempCreditMemoList stays
                                    ' empty. The Item lookup below then throws, and each field
                                    ' goes to the inner Catch.
                                    For Each tempQBLineItem In creditMemoList.First.creditMemoLineRetList
                                        If tempQBLineItem.TxnLineID = tempLine.TxnLineID Then
                                            tempCreditMemoList = CustomFieldsListCopier(tempQBLineItem.CustomField1, tempQBLineItem.CustomField2, tempQBLineItem.CustomField3, tempQBLineItem.CustomField4, tempQBLineItem.CustomField5, tempQBLineItem.CustomField6, tempQBLineItem.CustomField7, tempQBLineItem.CustomField8, tempQBLineItem.CustomField9, tempQBLineItem.CustomField10, tempQBLineItem.CustomField11, tempQBLineItem.CustomField12, tempQBLineItem.CustomField13, tempQBLineItem.CustomField14, tempQBLineItem.CustomField15)
                                        End If
                                    Next
                                End If
                                ' The numbering restarts for each line because DataExt numbers are
                                ' per line, from 1 upward.
                                customFieldCount = 0
                                For Each lineCustomField In gCustomFieldList
                                    Dim lineFieldStartCount As Integer = customFieldCount
                                    Try
                                        ' A new line has nothing in QuickBooks to delete. "Null"
                                        ' fields are skipped, and other values go straight to the
                                        ' modify request.
                                        If eventNewLineCounter And lineCustomField = "Null" Then
                                            customFieldCount = customFieldCount + 1
                                            Continue For
                                        ElseIf eventNewLineCounter And lineCustomField <> "Null" Then
                                            customFieldCount = customFieldCount + 1
                                        Else
                                            ' On an existing line, a changed value is first
                                            ' deleted and then, unless it is "Null", modified
                                            ' again. A changed value therefore costs two requests,
                                            ' and a value changed to "Null" costs one.
                                            If lineCustomField = tempCreditMemoList.Item(customFieldCount) Then
                                                customFieldCount = customFieldCount + 1
                                                Continue For
                                            Else
                                                eventCounter = True
                                                customFieldCount = customFieldCount + 1
                                                ' The header uses the already incremented count, so
                                                ' the delete targets the same DataExt number that
                                                ' the later modify uses.
                                                BuildXmlTableHeaderDelRq("DataExt", customFieldCount)
                                            End If
                                            ' "Null" is passed as the value so the builder
                                            ' produces the delete body for this field of this
                                            ' line.
                                            If BuildDataExtMod("Null", customFieldCount, "", "", "", TableNameQB, tempTxnID, tempLine.TxnLineID) = False Then
                                                'When this persists through due to input error
                                                'It will skip below code
                                                Continue For
                                            End If
                                            BuildXmlTableFooterDelRq("DataExt")
                                            gResponse = gXmlBuilder.NewSendRequest()
                                            GetAttributesFromDelRs("DataExt")

                                            If gStatusSeverity = "Error" Then
                                                NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & tempLine.TxnLineID & " Value: " & lineCustomField, gIDKEYUpdating)
                                                glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". TxnLineID: " & tempLine.TxnLineID & ". Custom Field: " & lineCustomField, gMyName, False)
                                            End If
                                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempTxnID, gXmlBuilder.GetXmlRequest))
                                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempTxnID, gResponse & gResponseQBError))
                                            ' After the delete, a "Null" value needs nothing more,
                                            ' so only changed non-Null values go on to the modify
                                            ' request.
                                            If lineCustomField = "Null" Then Continue For
                                        End If

                                        If lineCustomField = "Null" Then
                                            BuildXmlTableHeaderDelRq("DataExt", customFieldCount)
                                        Else
                                            BuildXmlTableHeaderModRq("DataExt", customFieldCount)
                                        End If

                                        ' When the builder returns False, the field is skipped
                                        ' without sending. The index was already moved in the
                                        ' branches above.
                                        If BuildDataExtMod(lineCustomField, customFieldCount, "", "", "", TableNameQB, tempTxnID, tempLine.TxnLineID) = False Then
                                            Continue For
                                        End If

                                        If lineCustomField = "Null" Then
                                            BuildXmlTableFooterDelRq("DataExt")
                                        Else
                                            BuildXmlTableFooterModRq("DataExt")
                                        End If

                                        ' The DataExt response replaces gResponse, which the
                                        ' refresh step later overwrites with a new query.
                                        gResponse = gXmlBuilder.NewSendRequest()

                                        If lineCustomField = "Null" Then
                                            GetAttributesFromDelRs("DataExt")
                                        Else
                                            GetAttributesFromModRs("DataExt")
                                        End If

                                        ' Line failures are logged with the TxnLineID so the exact
                                        ' line can be found. Processing then continues with the
                                        ' next field.
                                        If gStatusSeverity = "Error" Then
                                            NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & tempLine.TxnLineID & " Value: " & lineCustomField, gIDKEYUpdating)
                                            glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". TxnLineID: " & tempLine.TxnLineID & ". Custom Field: " & lineCustomField, gMyName, False)
                                        End If

                                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempTxnID, gXmlBuilder.GetXmlRequest))

                                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempTxnID, gResponse & gResponseQBError))

                                    Catch ex As Exception
                                        ' The Catch restores the index to its start plus one, so
                                        ' one failed field does not shift the numbering of the
                                        ' fields after it on this line.
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & lineCustomField, gIDKEYUpdating)
                                        glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". TxnLineID: " & tempLine.TxnLineID & ". Custom Field: " & lineCustomField, gMyName, False)
                                        customFieldCount = lineFieldStartCount + 1
                                        Continue For
                                    End Try
                                Next
                            Next
                        End If 'creditMemoList.Count > 0

                        'Stores the XML response after we get TxnID back.
                        If GlobalVariable.gRefreshDatabase Then
                            ' Refresh re-reads the memo after all custom-field requests, so the
                            ' database gets the final QuickBooks state, including new line IDs.
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.CreditMemo, tempTxnID)
                            GetAttributes(TableNameQB)
                            creditMemoList = New List(Of CreditMemo)
                            WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)
                            ' gUserData is attached to the first memo before writing. An empty
                            ' query result makes First throw into the outer Catch.
                            creditMemoList.First.UserData = gUserData

                            SendResponseToDatabase(creditMemoList)
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, tempTxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without a refresh, the operation field is written only when
                            ' gSetOperationFieldToResult is set.
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Updated"
                                SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                            End If
                        End If
                        ' A final log entry pairs whatever gXmlBuilder currently holds with the
                        ' last gResponse under the QuickBooks TxnID.
                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempTxnID, gXmlBuilder.GetXmlRequest))
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempTxnID, gResponse & gResponseQBError))
                    Else
                        ' This message gets an extra warning, but the error entry and NewError
                        ' below are still written.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database CreditMemo Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' This branch is reached when the modify response had Error severity or came
                    ' back empty.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' No request has been built for this record at this point, so the request entry
                ' holds whatever gXmlBuilder last held. The response entry holds the validation
                ' message.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponseError))
                glog.LogEntry(gError, "CreditMemo table. TxnID: " & _tempCreditMemo.TxnID & ". Error . " & gResponseError, gMyName, False)
                ' The database operation field is marked only when gSetOperationFieldToResult is
                ' set, but NewError is always called.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", gResponseError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Exceptions from any step end up here. gOperationResult and the database operation
            ' field are not updated on this path.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#Region "Send Response"
    ''' <summary>
    ''' SQLServer and Azure share one writer. Any other database type writes nothing, and
    ''' exceptions are logged but not rethrown.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _creditMemoList As List(Of CreditMemo))
        Try
            ' The writer is chosen by gDatabaseSchema.DbType, and the list is passed on as given.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_creditMemoList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_creditMemoList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_creditMemoList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_creditMemoList)
                Case DatabaseType.Oracle
                    OraclePopulate(_creditMemoList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending CreditMemo Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region
End Class
