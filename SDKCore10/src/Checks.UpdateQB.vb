' Pushes pending Check rows from the local database into QuickBooks and, when asked, writes the
' QuickBooks result back into the database. UpdateQB gathers rows from four queries (refresh,
' update, add, delete) into one list, loads each row's expense, item and applied-to-transaction
' child lines, and then sends each row by its Operation value to RefreshRecords, DeleteRecords,
' AddRecords or ModRecords. The helpers read shared globals rather than parameters: gIDKEYUpdating
' and gUserData must be set for each record before dispatch, and the status, response and
' operation-result globals pass each QuickBooks reply between calls. Every request and response is
' collected by TxnID in gRequestXmlList and gResponseXmlList, and TraceUpdateSave stores them at
' the end. gCancel is checked between phases and between records, and a set flag stops the run
' with False.
Imports Enumerations

Partial Public Class Checks

#Region "Proxy functions"
#Region "Update QuickBooks functions"
    ''' <summary>
    ''' Update To QuickBooks database
    ''' </summary>
    ''' <returns>true: success, false: failure</returns>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Check table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Check table.")
            ' The counters and both trace lists are reset so the saved trace holds only this run's
            ' requests.
            gRecordSent = 0
            ' The request ID rises by one for each record, even when the record throws. The third
            ' record therefore gets ID 3 even if the second one failed.
            Dim localRequestID As Integer = 1

            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' The list keeps the query order: all refresh rows, then update, add and delete rows.
            ' A row returned by more than one query is added once for each query and is processed
            ' that many times.
            checkListToUpd = New List(Of Check)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Getting the data to be processed
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A reader of Nothing means that category has no rows, so nothing is added.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim dr As New Check
                    dr.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(dr)
                End While
                ' Each reader is closed before the shared dataReaderObject field is given the next
                ' query.
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim dr As New Check
                    dr.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(dr)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim dr As New Check
                    dr.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(dr)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim dr As New Check
                    dr.SetDataFromDB(dataReaderObject)
                    checkListToUpd.Add(dr)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each dr As Check In checkListToUpd
                ' The child rows of each check are looked up by its TxnID in each child table and
                ' attached to that check's lists. The builders and helpers below can then see the
                ' lines.
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", dr.TxnID)
                While dataReaderObject.Read()
                    Dim ndr As New ExpenseLineRet
                    ndr.SetDataFromDB(dataReaderObject)
                    dr.expenseLineRetList.Add(ndr)
                End While
                dataReaderObject.Close()
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", dr.TxnID)
                While dataReaderObject.Read()
                    Dim ndr As New ItemLineRet
                    ndr.SetDataFromDB(dataReaderObject)
                    dr.itemLineRetList.Add(ndr)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", dr.TxnID)
                While dataReaderObject.Read()
                    Dim ndr As New AppliedToTxnRet
                    ndr.SetDataFromDB(dataReaderObject)
                    dr.appliedToTxnRetList.Add(ndr)
                End While
                dataReaderObject.Close()
                ' The cancel check runs after each check's children are loaded, so a long load can
                ' stop partway through.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Processing the SQL
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each dr As Check In checkListToUpd
                Try
                    ' The helpers read gIDKEYUpdating and gUserData instead of taking them as
                    ' arguments. They must be set before dispatch. For example, RefreshRecords
                    ' queries QuickBooks by gIDKEYUpdating.
                    gIDKEYUpdating = dr.TxnID
                    gUserData = dr.UserData

                    'Delete
                    If dr.Operation = "delete" Then DeleteRecords(dr)
                    'Insert
                    If dr.Operation = "add" Then AddRecords(dr, localRequestID)
                    'Update
                    If dr.Operation = "update" Then ModRecords(dr, localRequestID)
                    'Refresh
                    If dr.Operation = "refresh" Then RefreshRecords(dr)
                    ' Operation must match a lowercase string exactly. A value that matches none
                    ' of the four does nothing but still uses a request ID.
                    localRequestID += 1
                Catch ex As Exception
                    ' The ID also rises on failure, and Continue For skips the cancel check for
                    ' that record.
                    localRequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Check table. TxnID:" & dr.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'Saving the Trace
            TraceUpdateSave(TableNameQB)
            ' True means the loop finished. Failures of single records are only logged and
            ' recorded through NewError, and they don't change this result.
            Return True
        Catch ex As Exception
            ' Only failures outside the per-record Try reach here, such as a query or child-load
            ' error. No TxnID is available for them, so an empty key is recorded.
            glog.LogEntry(gError, "Error Updating QuickBooks Check table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

#End Region
#End Region

#Region "Update QuickBooks private functions "
    ''' <summary>
    ''' Fetches the QuickBooks copy of the check by gIDKEYUpdating, writes it into the database and
    ''' marks the row "Refreshed". _tempCheck is used only in the error message.
    ''' </summary>
    Private Sub RefreshRecords(_tempCheck As Check)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'the RQ is used to refresh a record **from QB to the DB** 
            SendRequestToQB_TxnID(TableNameQB, qbTableName.Check, gIDKEYUpdating)
            'Update information Status Code and Status Message
            GetAttributes(TableNameQB)
            ' Success needs a severity other than "Error", which GetAttributes sets, and a
            ' non-empty response.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                checkList = New List(Of Check)
                WalkCheckQueryRs(checkList, gResponse, False, False)
                ' First throws if the parsed response holds no check. The catch below records that
                ' failure. The run's user data is copied so the stored row keeps it.
                checkList.First.UserData = gUserData 'Setting the user data to items in the result...
                SendResponseToDatabase(checkList)
                gOperationResult = "Refreshed"
                ' The operation field is set on the row that has the TxnID returned by QuickBooks.
                SetOperationFieldTxnID(TableNameDB, checkList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' When this exact message comes back, a warning is logged in addition to the
                ' error.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Check is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database Check Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Check table. TxnID:" & _tempCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' In trial mode the sub returns before any request. Nothing is traced, no error is recorded
    ''' and the operation field is left as it was.
    ''' </summary>
    Private Sub DeleteRecords(_tempCheck As Check)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempCheck.TxnID, TableNameQB)

            ' The request and response are traced whether the delete succeeded or not. The
            ' response entry joins the raw response and any QuickBooks error text.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, gResponse & gResponseQBError))

            ' A status code compared as the string "0" counts as success. Any other code takes the
            ' error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCheck.TxnID, gMyName, False)
                'Delete from QBDB
                If gRefreshDatabase Then
                    ' The parent row and five child tables are cleared by the check's TxnID. Item
                    ' lines under item groups are then cleared by each group's TxnLineID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempCheck.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempCheck.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempCheck.TxnID)

                    For Each ig As ItemGroupLineRet In _tempCheck.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", ig.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCheck.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Check. Record: " & _tempCheck.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The row is marked "Error" only when gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Check table. TxnID:" & _tempCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the check, builds the add request from header, body and footer, and sends it. On
    ''' success it either replaces the local rows with the version QuickBooks returned or just marks
    ''' the row "Added". _requestID is placed in the request header.
    ''' </summary>
    Private Sub AddRecords(_tempCheck As Check, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim tmpStr As String
            'Checking if we have all the necessary fields
            Dim myResponse As String = _tempCheck.CheckBeforeSend_AddRq()
            If myResponse = "" Then
                'Adding the XML tables
                Dim response As String = ""
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'If no error proceed
                tmpStr = _tempCheck.BuildXml_AddRq()
                ' A non-empty result from BuildXml_AddRq is error text. It is traced as the
                ' response, and the sub exits without building the footer or sending anything.
                If tmpStr <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, tmpStr))
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                    End If
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                ' The footer closes the request begun by the header. NewSendRequest then sends it
                ' and returns the raw response.
                BuildXmlTableFooterAddRq(TableNameQB)
                response = gXmlBuilder.NewSendRequest()
                'That information you only see it here...you can use it if you want to store it....
                'Extract information such as status code and message
                GetAttributesFromAddRs(TableNameQB)

                ' This first result becomes "Error" on a QuickBooks error and otherwise is the
                ' severity. The branches below replace it before writing it.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, response))

                ' These are the same success conditions as in RefreshRecords, now applied to the
                ' add response.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    'Deleting the record from the database... if it is asked ...
                    If gRefreshDatabase Then
                        ' The local rows are deleted so they can be written again from the
                        ' QuickBooks response. The operation field is then set on the row with the
                        ' TxnID from that response.
                        DeleteTxnRecordFromDB(TableNameDB, _tempCheck.TxnID, False)
                        DeleteChildRecordFromDB("linkedtxnret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("appliedtotxnret", _tempCheck.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempCheck.TxnID)

                        For Each ig As ItemGroupLineRet In _tempCheck.itemGroupLineRetList
                            DeleteChildRecordFromDB("itemlineret", ig.TxnLineID)
                        Next
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        checkList = New List(Of Check)
                        WalkCheckQueryRs(checkList, gResponse, True, False)
                        checkList.First.UserData = gUserData 'Setting the user data to items in the result... 
                        SendResponseToDatabase(checkList)
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, checkList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the local row is marked "Added" only when
                        ' gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                        End If
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Check. " & gStatusMessage, gMyName, False)
                    ' When QuickBooks rejects the add, the row is marked "Error" whether or not
                    ' gSetOperationFieldToResult is set. The validation-failure branch below
                    ' instead depends on that flag.
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' When validation fails, the request is never built or sent, and the validation
                ' message is traced as the response.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCheck.TxnID, myResponse))
                'Error in parsing record. Upd operation set to error
                glog.LogEntry(gError, "Check table. TxnID: " & _tempCheck.TxnID & ". Error . " & myResponse, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCheck.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", myResponse, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Check table. TxnID:" & _tempCheck.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


#End Region

End Class
