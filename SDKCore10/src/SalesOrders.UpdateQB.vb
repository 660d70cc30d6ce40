' Pushes pending sales-order changes from the local database to QuickBooks. UpdateQB gathers the
' rows marked for refresh, update, add and delete into one list and loads each order's line and
' line-group child rows. It then sends each order, by its Operation value, to RefreshRecords,
' DeleteRecords, AddRecords or ModRecords. These calls share global state: the current TxnID and
' user data, and the status code, message and response of the last QuickBooks call. RefreshRecords
' and DeleteRecords read gIDKEYUpdating and gUserData, which the dispatch loop sets, so they rely
' on being called from it. gCancel is checked between phases, and a cancel raises CancelEvent and
' returns False.
Imports SDKCore10.Module_SDKCore
Imports SDKCore10.GlobalVariable
Imports Enumerations

Partial Public Class SalesOrders

    ''' <summary>
    ''' Raised by DeleteRecords with the number of orders deleted so far and the expected delete
    ''' total, for example (2, 5).
    ''' </summary>
    Public Event RecordEvent As RecordEventEventHandler

    ''' <summary>
    ''' Returns False when cancelled or when an exception escapes the gathering phase. A failure on
    ''' a single order is logged and skipped, so the run can still return True.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' Starts at 1 and goes up once per order, whether or not it succeeds, and is passed to
        ' AddRecords and ModRecords. The third order in the list therefore gets 3.
        Dim _lineCounter As Integer

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesOrder table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesOrder table.")
            gRecordSent = 0
            _lineCounter = 1
            ' Reset on every run. DeleteRecords appends a request and a response tuple keyed by
            ' TxnID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            salesOrderListToUpd = New List(Of SalesOrder)
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The four queries run in the order refresh, update, add, delete, and this becomes the
            ' processing order. Rows are appended without checking for duplicates.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempsalesOrder As SalesOrder
                While dataReaderObject.Read
                    _tempsalesOrder = New SalesOrder
                    _tempsalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(_tempsalesOrder)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempsalesOrder As SalesOrder
                While dataReaderObject.Read
                    _tempsalesOrder = New SalesOrder
                    _tempsalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(_tempsalesOrder)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempsalesOrder As SalesOrder
                While dataReaderObject.Read
                    _tempsalesOrder = New SalesOrder
                    _tempsalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(_tempsalesOrder)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Dim _tempsalesOrder As SalesOrder
                While dataReaderObject.Read
                    _tempsalesOrder = New SalesOrder
                    _tempsalesOrder.SetDataFromDB(dataReaderObject)
                    salesOrderListToUpd.Add(_tempsalesOrder)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each _tempsalesOrder As SalesOrder In salesOrderListToUpd
                ' Child rows are looked up by the parent's TxnID and attached to that order, so
                ' DeleteRecords can later walk the line groups.
                dataReaderObject = GetDataRecordsByTableChildName("salesorderlineret", _tempsalesOrder.TxnID)
                Dim _salesOrderLineRet As SalesOrderLineRet
                While dataReaderObject.Read
                    _salesOrderLineRet = New SalesOrderLineRet
                    _salesOrderLineRet.SetDataFromDB(dataReaderObject)
                    _tempsalesOrder.salesOrderLineRetList.Add(_salesOrderLineRet)
                End While
                dataReaderObject.Close()
                dataReaderObject = GetDataRecordsByTableChildName("salesorderlinegroupret", _tempsalesOrder.TxnID)
                Dim _salesOrderLineGroupRet As SalesOrderLineGroupRet
                While dataReaderObject.Read
                    _salesOrderLineGroupRet = New SalesOrderLineGroupRet
                    _salesOrderLineGroupRet.SetDataFromDB(dataReaderObject)
                    _tempsalesOrder.salesOrderLineGroupRetList.Add(_salesOrderLineGroupRet)
                End While
                dataReaderObject.Close()
                ' Cancel is checked once per order after its children load, so a cancel leaves no
                ' order half-loaded.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The totals come from the table entry for gCurrentTableNameDB, not TableNameDB, and
            ' are used only as the denominators for progress events.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount

            For Each _tempsalesOrder As SalesOrder In salesOrderListToUpd
                Try
                    ' Set before dispatch because the helper methods read these globals instead of
                    ' the order's own fields.
                    gIDKEYUpdating = _tempsalesOrder.TxnID
                    gUserData = _tempsalesOrder.UserData

                    ' The comparisons are exact and case-sensitive. An Operation such as "Delete"
                    ' matches no branch and the order is passed over without a log entry, though
                    ' the counter still advances.
                    If _tempsalesOrder.Operation = "delete" Then
                        DeleteRecords(_tempsalesOrder)
                    End If
                    If _tempsalesOrder.Operation = "add" Then
                        AddRecords(_tempsalesOrder, _lineCounter)
                    End If
                    If _tempsalesOrder.Operation = "update" Then
                        ModRecords(_tempsalesOrder, _lineCounter)
                    End If
                    If _tempsalesOrder.Operation = "refresh" Then
                        RefreshRecords(_tempsalesOrder)
                    End If

                    _lineCounter += 1
                Catch ex As Exception
                    ' Also incremented here, so the counter stays equal to the order's position in
                    ' the list after a failure.
                    _lineCounter += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesOrder table. TxnID:" & _tempsalesOrder.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Reached only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesOrder table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        Finally
            ' Closes a reader left open when an exception was thrown in the middle of a read loop.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then
                dataReaderObject.Close()
            End If
        End Try
    End Function

    Private Sub RefreshRecords(_tempSalesOrder As SalesOrder)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Queries by gIDKEYUpdating, which the dispatch loop set to this order's TxnID.
            SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, gIDKEYUpdating)

            GetAttributes(TableNameQB)

            ' Both conditions must hold: the severity is not Error and a response body was
            ' returned. Otherwise the else branch logs the failure.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                salesOrderList = New List(Of SalesOrder)
                WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)
                ' Only the first parsed order is used. The caller's user data is copied onto it so
                ' the database write keeps it.
                salesOrderList.First.UserData = gUserData
                SendResponseToDatabase(salesOrderList)
                gOperationResult = "Refreshed"
                ' The operation field is written against the TxnID taken from the QuickBooks
                ' response, after gOperationResult is set to "Refreshed".
                SetOperationFieldTxnID(TableNameDB, salesOrderList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match message adds a warning, and the error below is still logged and
                ' recorded.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database SalesOrder Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. SalesOrder table. TxnID:" & _tempSalesOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Private Sub DeleteRecords(_tempSalesOrder As SalesOrder)
        Try
            ' In trial mode the delete is skipped with only a warning. No error is recorded and no
            ' counter changes.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempSalesOrder.TxnID, TableNameQB)
            ' The request and response are recorded whatever the outcome. The response text has
            ' gResponseQBError appended, so a QuickBooks error is kept alongside it.
            gRequestXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempSalesOrder.TxnID, gResponse & gResponseQBError))
            ' A status code of "0" means QuickBooks accepted the delete. Any other code goes to
            ' the error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesOrder.TxnID, gMyName, False)
                ' gRefreshDatabase decides whether the local copy is removed as well. When it is
                ' False, QuickBooks and the database differ until a later refresh.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempSalesOrder.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempSalesOrder.TxnID)
                    DeleteChildRecordFromDB("salesorderlineret", _tempSalesOrder.TxnID)
                    DeleteChildRecordFromDB("salesorderlinegroupret", _tempSalesOrder.TxnID)
                    ' Lines stored under a line group are keyed by the group's TxnLineID, not the
                    ' order's TxnID. They are removed through the group list that UpdateQB loaded,
                    ' so an order whose children were not loaded would leave these rows behind.
                    For Each _tempData As SalesOrderLineGroupRet In _tempSalesOrder.salesOrderLineGroupRetList
                        DeleteChildRecordFromDB("salesorderlineret", _tempData.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesOrder.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesOrder. Record: " & _tempSalesOrder.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The row is marked "Error" only when gSetOperationFieldToResult is on. Otherwise
                ' its Operation value is unchanged.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesOrder table. TxnID:" & _tempSalesOrder.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
