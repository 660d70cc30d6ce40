Imports Enumerations

Partial Public Class Checks


#Region "Events"

#End Region

#Region "Methods/Functions"


    ''' <summary>
    ''' This function sends update request to QuickBooks for Check records in the QuickBooks database.
    ''' </summary>
    ''' <param name="_tempCheck">_tempCheck is an object of Check type that holds the information passed from the database.</param>
    ''' <param name="_requestID">_requestID is an integer value for the QuickBooks request ID</param>
    Private Sub ModRecords(ByVal _tempCheck As Check, ByVal _requestID As Integer)

        Dim xmlOut As String = ""

        Try

            'display to user what action is happening
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Cancellation is checked once, before building. A cancel after this point doesn't
            ' stop the send.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            xmlOut = String.Empty

            ' An empty result means the record passed the pre-send check. Any other text is the
            ' error message that the Else branch stores and logs.
            xmlOut = _tempCheck.CheckBeforeSend_ModRq()

            If xmlOut = "" Then

                ' Builds and sends the request, repeating only while the status code is 3200. Each
                ' repeat copies the EditSequence from the returned record into _tempCheck before
                ' rebuilding. Any other code ends the loop.
                Do '1810586
                    Call BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    'call function to create xml for Check record 
                    xmlOut = _tempCheck.BuildXml_ModRq()
                    If xmlOut = "" Then
                        ' The footer is added only when the record XML built with no error.
                        ' Otherwise (BuildXml_ModRq has logged and recorded the error) the row is
                        ' marked and the sub exits with nothing sent.
                        Call BuildXmlTableFooterModRq(TableNameQB) '1810586
                    Else
                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, xmlOut))
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                        End If
                        RaiseEvent StatusEvent("Error parsing record from database...")
                        Exit Sub
                    End If

                    gResponse = gXmlBuilder.NewSendRequest()

                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim _checkList As New List(Of Check)
                        Call WalkCheckQueryRs(_checkList, gResponse, False, True)
                        ' First throws if the response holds no Check record. The Catch below then
                        ' logs it and records the error.
                        _tempCheck.EditSequence = _checkList.First.EditSequence
                    Else
                        Exit Do
                    End If
                    '1810586
                Loop

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If


                'add key, value to collection
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, gResponse))

                ' Success needs both a severity other than Error and a non-empty response.
                If (gStatusSeverity <> "Error") And (gResponse <> "") Then

                    GlobalVariable.gRecordUpdated = GlobalVariable.gRecordUpdated + 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)

                    gOperationResult = "Updated"

                    If GlobalVariable.gRefreshDatabase Then
                        'set to database
                        checkList = New List(Of Check)

                        Call WalkCheckQueryRs(checkList, gResponse, False, True)
                        checkList.First.UserData = gUserData
                        Call SendResponseToDatabase(checkList)

                        SetOperationFieldTxnID(TableNameDB, checkList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a refresh, the operation field is written only when this flag is
                        ' set. The error paths above write it unconditionally.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                        End If
                    End If
                Else
                    'code to update table to error
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Check. " + gStatusMessage, gMyName, False)

                    gOperationResult = "Error"

                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                End If

            Else
                ' The lists get an entry for this TxnID even though nothing was sent, with the
                ' validation message in place of a response.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempCheck.TxnID, xmlOut))

                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                End If

                glog.LogEntry(gError, "Check table. TxnID: " + _tempCheck.TxnID + ". Error . " + xmlOut, gMyName, False)
                NewError(TableNameQB, "ModRecords", xmlOut, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Check table. TxnID:" + _tempCheck.TxnID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' This function takes a list of checks and sends them to the database with a specific utility function corresponding to the database type chosen.
    ''' </summary>
    ''' <param name="_checkList">_checkList is a List(Of Check) that holds the Check data from the QuickBooks data, and will be sent to the database.</param>
    Private Sub SendResponseToDatabase(ByVal _checkList As List(Of Check))
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_checkList)

                Case DatabaseType.SQLServer
                    SQLServerPopulate(_checkList)

                Case DatabaseType.Azure
                    SQLServerPopulate(_checkList)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_checkList)

                Case DatabaseType.Oracle
                    OraclePopulate(_checkList)

            End Select
        Catch ex As Exception
            ' Failures are only logged and not rethrown, so ModRecords still raises the refreshed
            ' status after a failed write.
            glog.LogEntry(gError, "Error Sending Check Response to database. " + ex.Message, gMyName, False)
        End Try
    End Sub
#End Region

End Class
