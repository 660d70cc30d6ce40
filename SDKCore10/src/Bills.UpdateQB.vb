' Pushes pending Bill changes from the local database to QuickBooks and, when gRefreshDatabase is
' set, writes the results back into the database. UpdateQB gathers the rows marked for refresh,
' update, add and delete into billListToUpd. It loads each row's linked-transaction, expense-line
' and item-line children, then sends each row to RefreshRecords, DeleteRecords, AddRecords or
' ModRecords according to its Operation value. These methods share module-level state:
' gIDKEYUpdating and gUserData are set per row before the call, and each request/response XML pair
' is stored by TxnID in gRequestXmlList and gResponseXmlList. gCancel is checked between stages,
' and a cancel raises CancelEvent and ends the pass.
Imports Enumerations
Imports OnDemandScheduler

Partial Public Class Bills

#Region "Send to QB"

    ''' <summary>
    ''' Returns True when the pass reaches its end, even if single rows failed, since those are
    ''' logged, recorded through NewError and skipped. Returns False on cancel or on an exception
    ''' outside the per-row loop. tempRequestID starts at 1 and goes up by one per row whether the
    ''' row succeeds or fails, so the third row gets request ID 3.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim dr As Bill
        Dim drChild As LinkedTxn
        Dim tempExpenseLineRet As ExpenseLineRet
        Dim tempItemLineRet As ItemLineRet
        Dim tempRequestID As Integer

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Bill table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Bill table.")
            gRecordSent = 0
            tempRequestID = 1
            ' Both XML lists are created fresh on each call, so they hold only this pass's pairs.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            billListToUpd = New List(Of Bill)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent() : Return False
            Else
                'For refresh
                dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

                ' Rows are appended in the order refresh, update, add, delete, and the dispatch
                ' loop below handles them in that order. The four reads differ only in which
                ' getter supplies the reader. A getter that returns Nothing just adds no rows for
                ' that group.
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        dr = New Bill
                        dr.SetDataFromDB(dataReaderObject)
                        billListToUpd.Add(dr)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        dr = New Bill
                        dr.SetDataFromDB(dataReaderObject)
                        billListToUpd.Add(dr)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        dr = New Bill
                        dr.SetDataFromDB(dataReaderObject)
                        billListToUpd.Add(dr)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        dr = New Bill
                        dr.SetDataFromDB(dataReaderObject)
                        billListToUpd.Add(dr)
                    End While
                    dataReaderObject.Close()
                End If

                If gCancel Then
                    RaiseEvent CancelEvent() : Return False
                Else
                    ' Children are matched to their parent by TxnID and added to the Bill's own
                    ' lists, so each per-row handler receives the Bill with its children attached.
                    For Each dr In billListToUpd

                        'Get LinkedTxn
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", dr.TxnID)
                        While dataReaderObject.Read
                            drChild = New LinkedTxn
                            drChild.SetDataFromDB(dataReaderObject)
                            dr.linkedTxnList.Add(drChild)
                        End While
                        dataReaderObject.Close()

                        'Get expenselineret
                        dataReaderObject = GetDataRecordsByTableChildName("expenselineret", dr.TxnID)
                        While dataReaderObject.Read
                            tempExpenseLineRet = New ExpenseLineRet
                            tempExpenseLineRet.SetDataFromDB(dataReaderObject)
                            dr.expenseLineRetList.Add(tempExpenseLineRet)
                        End While
                        dataReaderObject.Close()

                        'Get itemlineret
                        dataReaderObject = GetDataRecordsByTableChildName("itemlineret", dr.TxnID)
                        While dataReaderObject.Read
                            tempItemLineRet = New ItemLineRet
                            tempItemLineRet.SetDataFromDB(dataReaderObject)
                            dr.itemLineRetList.Add(tempItemLineRet)
                        End While
                        dataReaderObject.Close()

                        ' Cancel is checked once per parent row, after all three child tables for
                        ' that row have been read.
                        If gCancel Then
                            RaiseEvent CancelEvent() : Return False
                        End If
                    Next
                End If

                RaiseEvent StatusEvent("Database queried")

                If gCancel Then
                    RaiseEvent CancelEvent() : Return False
                Else
                    'Get attributes from table
                    gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
                    gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
                    gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
                    gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

                    For Each dr In billListToUpd
                        Try
                            ' These two must be set before the call. RefreshRecords queries
                            ' QuickBooks by gIDKEYUpdating and copies gUserData onto the refreshed
                            ' row. AddRecords copies gUserData onto the added row, and the
                            ' handlers pass gIDKEYUpdating to NewError.
                            gIDKEYUpdating = dr.TxnID
                            gUserData = dr.UserData

                            ' Operation must match one of the four lowercase words exactly. A row
                            ' with any other value sends nothing but still uses up a request ID.
                            If dr.Operation = "delete" Then
                                DeleteRecords(dr)
                            End If

                            If dr.Operation = "add" Then
                                AddRecords(dr, tempRequestID)
                            End If

                            If dr.Operation = "update" Then
                                ModRecords(dr, tempRequestID)
                            End If

                            If dr.Operation = "refresh" Then
                                RefreshRecords(dr)
                            End If

                            tempRequestID = tempRequestID + 1
                        Catch ex As Exception
                            ' A failing row is logged with its TxnID and recorded via NewError,
                            ' and the loop goes on to the next row. The request ID still advances,
                            ' which keeps the one-ID-per-row numbering.
                            tempRequestID = tempRequestID + 1
                            glog.LogEntry(gError, "Error Updating QuickBooks Bill table. TxnID:" & dr.TxnID & ". " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                            Continue For
                        End Try

                        ' A row that threw skips this check through Continue For, so a cancel
                        ' during that row is noticed only after the next row.
                        If gCancel Then
                            RaiseEvent CancelEvent() : Return False
                        End If
                    Next
                End If

                ' Runs once, after every row has been handled. A cancelled pass returns before
                ' reaching it.
                TraceUpdateSave(TableNameQB)

            End If

            Return True
        Catch ex As Exception
            ' Failures while reading the database or the table totals end the whole pass with
            ' False and an error recorded with an empty key.
            glog.LogEntry(gError, "Error Updating QuickBooks Bill table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one Bill from QuickBooks and overwrites the database copy. The query uses
    ''' gIDKEYUpdating, and the parameter appears only in the exception log.
    ''' </summary>
    Private Sub RefreshRecords(_tempBill As Bill)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent() : Return
            Else
                SendRequestToQB_TxnID(TableNameQB, qbTableName.Bill, gIDKEYUpdating)
                GetAttributes(TableNameQB)

                ' Success needs both a severity other than "Error" and a non-empty response.
                ' billList.First requires that WalkBillQueryRs produced at least one Bill; if it
                ' produced none, the call throws and the Catch records the error.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    billList = New List(Of Bill)
                    WalkBillQueryRs(billList, gResponse, False, False)
                    billList.First.UserData = gUserData
                    SendResponseToDatabase(billList)
                    ' The operation field is set to "Refreshed" on the row keyed by the TxnID
                    ' parsed from the QuickBooks response.
                    gOperationResult = "Refreshed"
                    SetOperationFieldTxnID(TableNameDB, billList.First.TxnID)

                    RaiseEvent StatusEvent("Record refreshed on the database...")
                Else
                    ' A not-found reply adds an extra warning line. The error log and the NewError
                    ' record follow in every failure case.
                    If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                        glog.LogEntry(gWarning, "Bill is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    End If

                    glog.LogEntry(gError, "Error Refreshing database Bill Table. " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one Bill from QuickBooks by TxnID and, optionally, from the database together with
    ''' its children.
    ''' </summary>
    Private Sub DeleteRecords(_tempBill As Bill)
        Dim recordDeleted As Boolean

        Try
            ' In trial mode the row is left untouched: nothing is sent, no XML is stored and the
            ' operation field is not changed.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent() : Return
            Else
                DeleteTxnRecordFromQB(_tempBill.TxnID, TableNameQB)
                ' The request and response are stored before the status is checked, so failed
                ' deletes keep their XML as well. The stored response is the raw response with any
                ' QuickBooks error text appended.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, gResponse & gResponseQBError))

                ' Only status code "0" counts as a successful delete. gRecordDeleted is a shared
                ' running count, reported against the total read from the table entry.
                If gStatusCode = "0" Then
                    gRecordDeleted = gRecordDeleted + 1
                    RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                    glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBill.TxnID, gMyName, False)

                    ' The parent row and the four child tables are cleared by TxnID. Item lines
                    ' under each item group line are then cleared by that line's TxnLineID,
                    ' because they are keyed by the group line rather than by the Bill.
                    If gRefreshDatabase = True Then
                        DeleteTxnRecordFromDB(TableNameDB, _tempBill.TxnID, recordDeleted)
                        DeleteChildRecordFromDB("linkedtxnret", _tempBill.TxnID)
                        DeleteChildRecordFromDB("expenselineret", _tempBill.TxnID)
                        DeleteChildRecordFromDB("itemlineret", _tempBill.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", _tempBill.TxnID)

                        For Each tempItemGroupLineRet As ItemGroupLineRet In _tempBill.itemGroupLineRetList
                            Call DeleteChildRecordFromDB("itemlineret", tempItemGroupLineRet.TxnLineID)
                        Next

                        glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBill.TxnID, gMyName, False)

                        RaiseEvent StatusEvent("Record deleted on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error deleting record. Table: Bill. Record: " & _tempBill.TxnID & ". " & gStatusMessage, gMyName, False)

                    ' On failure the operation field is marked "Error" only when
                    ' gSetOperationFieldToResult is set. Otherwise the row keeps its current
                    ' operation value.
                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                    End If

                    RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates one Bill, builds and sends an AddRq, and on success replaces the local row with
    ''' the Bill that QuickBooks returns. _requestID goes into the request header, so each request
    ''' in a pass carries its own ID.
    ''' </summary>
    Private Sub AddRecords(_tempBill As Bill, _requestID As Integer)
        Dim resultCheck As String
        Dim recordDeleted As Boolean

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent() : Return
            Else
                resultCheck = ""

                'Check if the mandatory fields for add requests are ok
                resultCheck = _tempBill.CheckBeforeSend_AddRq()

                ' CheckBeforeSend_AddRq returns an empty string when every mandatory field is
                ' present, and a message otherwise. That message becomes the stored response and
                ' the NewError text.
                If resultCheck = "" Then
                    'BUILD AddRq
                    Call BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                    ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                    ' error) marks the row and ends the add here, after the header is built but
                    ' before the footer is written, anything is sent, or any request or response is
                    ' stored.
                    resultCheck = _tempBill.BuildXml_AddRq
                    If resultCheck <> "" Then
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                        End If
                        Return
                    End If
                    Call BuildXmlTableFooterAddRq(TableNameQB)
                    'SEND REQUEST TO QB
                    gResponse = gXmlBuilder.NewSendRequest()
                    'EVALUATE RESPONSE FROM QB
                    'Tracking errors
                    GetAttributesFromAddRs(TableNameQB)

                    ' This value survives only on one path: success with neither gRefreshDatabase
                    ' nor gSetOperationFieldToResult set. Every other path overwrites it with
                    ' "Added" or "Error" below.
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    'Save xml request and response
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, gResponse & gResponseQBError))

                    ' The same success test as RefreshRecords: a severity other than "Error"
                    ' together with a non-empty response.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        If gRefreshDatabase = True Then
                            'First delete record
                            DeleteTxnRecordFromDB(TableNameDB, _tempBill.TxnID, recordDeleted)
                            DeleteChildRecordFromDB("linkedtxnret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("expenselineret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("itemlineret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("itemgrouplineret", _tempBill.TxnID)

                            For Each tempItemGroupLineRet As ItemGroupLineRet In _tempBill.itemGroupLineRetList
                                Call DeleteChildRecordFromDB("itemlineret", tempItemGroupLineRet.TxnLineID)
                            Next

                            RaiseEvent StatusEvent("Record deleted on the database...")

                            'Second insert the new record with the response
                            billList = New List(Of Bill)
                            WalkBillQueryRs(billList, gResponse, True, False)
                            billList.First.UserData = gUserData

                            ' Fills shared lists from the added Bill. Item ListIDs are added once
                            ' each, with empty ones skipped. TxnIDs of linked PurchaseOrders are
                            ' added with no duplicate check. Vendor ListIDs are added once each,
                            ' with an empty value allowed.
                            For Each tempBill In billList
                                For Each tempBillItem In tempBill.itemLineRetList
                                    If gTxnLineItemIDKEY.Contains(tempBillItem.ItemRef_ListID) = False And tempBillItem.ItemRef_ListID <> "" Then
                                        gTxnLineItemIDKEY.Add(tempBillItem.ItemRef_ListID)
                                    End If
                                Next

                                For Each tempBillLinkedTxn As LinkedTxn In tempBill.linkedTxnList
                                    If tempBillLinkedTxn.TxnType = "PurchaseOrder" Then
                                        gTxnBillLinkedIDKEY.Add(tempBillLinkedTxn.TxnID)
                                    End If
                                Next

                                If gVendorLinkedToBill.Contains(tempBill.VendorRef_ListID) = False Then
                                    gVendorLinkedToBill.Add(tempBill.VendorRef_ListID)
                                End If
                            Next

                            SendResponseToDatabase(billList)

                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, billList.First.TxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Added"
                                SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                            End If
                        End If
                    Else
                        ' Unlike a validation failure, a rejected send always marks the row
                        ' "Error", whatever gSetOperationFieldToResult holds.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: Bill. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)

                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                Else
                    ' No AddRq was built for this row, so the stored request is whatever the
                    ' shared gXmlBuilder holds at this point, and the response slot holds the
                    ' validation message.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBill.TxnID, resultCheck))

                    glog.LogEntry(gError, "Bill table. TxnID: " & _tempBill.TxnID & ". " & "Error . " & resultCheck, gMyName, False)

                    If gSetOperationFieldToResult Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                    End If

                    NewError(TableNameQB, "AddRecords", resultCheck, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
