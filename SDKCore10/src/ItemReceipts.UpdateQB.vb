' Pushes pending ItemReceipt changes from the local database to QuickBooks and, where enabled,
' brings the database back in line with the result. UpdateQB gathers the rows marked for refresh,
' update, add and delete into one list, loads each receipt's linked transaction, expense line and
' item line children, then sends each receipt to the refresh, delete, add or modify routine named
' by its Operation field. The routines share state through globals: gIDKEYUpdating and gUserData
' are set for each record before dispatch, and gResponse, gStatusCode and gStatusMessage are
' filled by the QuickBooks request calls and read right after them. gCancel is checked between
' stages, and each failure is logged and passed to NewError.
Imports SDKDB10
Imports Enumerations

Partial Public Class ItemReceipts
    'Purpose: This is a collection of Items
    '         This class contains methods to work with these collections
    '         to populate a collection from Qb XML or to generate
    '         Qb update XML

    Public Function UpdateQB() As Boolean
        '        Purpose:   Make a copy of all records from the selected table to the QuickBooks records
        '        Update QB from the table type

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemReceipt table.", gMyName, False)

            RaiseEvent StatusEvent("Updating to QuickBooks. ItemReceipt table.")
            ' Only the sent counter is reset here; the other progress counters are not touched in
            ' this method.
            gRecordSent = 0

            ' One-based position of the current record in the list, passed to AddRecords and
            ' ModRecords; it rises by one per record on both the success and the error path, so
            ' the third receipt always gets 3.
            Dim i As Integer = 1

            ' Fresh request and response lists for this run; DeleteRecords appends one pair per
            ' delete, keyed by TxnID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' Every operation type goes into this single list in load order (refresh, update, add,
            ' delete), so records are processed in that order.
            itemReceiptListToUpd = New List(Of ItemReceipt)

            'Get Refreshed Records From Database
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            ' A Nothing reader is skipped, so an empty or unavailable result simply adds no
            ' receipts.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _TempData As New ItemReceipt
                    _TempData.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(_TempData)
                Loop
                dataReaderObject.Close()
            End If

            'Get ToUpdate  Records From Database
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _TempData As New ItemReceipt
                    _TempData.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(_TempData)
                Loop
                dataReaderObject.Close()
            End If

            'Get ToAdd  Records From Database
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _TempData As New ItemReceipt
                    _TempData.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(_TempData)
                Loop
                dataReaderObject.Close()
            End If

            'Get ToDelete  Records From Database
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _TempData As New ItemReceipt
                    _TempData.SetDataFromDB(dataReaderObject)
                    itemReceiptListToUpd.Add(_TempData)
                Loop
                dataReaderObject.Close()
            End If

            ' Checked once after all loading, before any child rows are read or anything is sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child rows are read per receipt by its TxnID, so each receipt carries its lines
            ' before add or modify builds a request from it.
            For Each _tempItemReceipt As ItemReceipt In itemReceiptListToUpd

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Get the linkedtxnrets from database
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", _tempItemReceipt.TxnID)

                ' Unlike the top-level loads, these child readers are used without a Nothing
                ' check.
                Do While dataReaderObject.Read
                    Dim _TempData As New LinkedTxn
                    _TempData.SetDataFromDB(dataReaderObject)
                    _tempItemReceipt.linkedTxnList.Add(_TempData)
                Loop
                dataReaderObject.Close
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Get the expenselinerets from database
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", _tempItemReceipt.TxnID)

                Do While dataReaderObject.Read
                    Dim _TempData As New ExpenseLineRet
                    _TempData.SetDataFromDB(dataReaderObject)
                    _tempItemReceipt.expenseLineRetList.Add(_TempData)
                Loop
                dataReaderObject.Close
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Get the itemlinerets from database
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", _tempItemReceipt.TxnID)

                Do While dataReaderObject.Read
                    Dim _TempData As New ItemLineRet
                    _TempData.SetDataFromDB(dataReaderObject)
                    _tempItemReceipt.itemLineRetList.Add(_TempData)
                Loop
                dataReaderObject.Close
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Totals come from the table entry for gCurrentTableNameDB and feed progress events
            ' such as the RecordEvent raised in DeleteRecords.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _tempItemReceipt As ItemReceipt In itemReceiptListToUpd
                Try
                    ' Set before dispatch because the called routines read these globals rather
                    ' than the receipt, for example RefreshRecords queries by gIDKEYUpdating.
                    gIDKEYUpdating = _tempItemReceipt.TxnID
                    gUserData = _tempItemReceipt.UserData

                    ' The Operation checks are independent Ifs; a value matching none of the four
                    ' strings is skipped but still advances i.
                    If _tempItemReceipt.Operation = "delete" Then
                        DeleteRecords(_tempItemReceipt)
                    End If


                    If _tempItemReceipt.Operation = "add" Then
                        AddRecords(_tempItemReceipt, i)
                    End If

                    If _tempItemReceipt.Operation = "update" Then

                        ModRecords(_tempItemReceipt, i)
                    End If

                    If _tempItemReceipt.Operation = "refresh" Then
                        RefreshRecords(_tempItemReceipt)
                    End If

                    i += 1

                Catch ex As Exception
                    i += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)

                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when the loop finishes without cancelling.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes whichever reader was open when the error hit, so a failure mid-read does not
            ' leave it open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then
                dataReaderObject.Close()
            End If
            glog.LogEntry(gError, "Error Updating QuickBooks ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    Private Sub RefreshRecords(ByVal _tempItemReceipt As ItemReceipt)

        Try

            ' Re-reads one receipt from QuickBooks by TxnID and overwrites the local copy with it.
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            SendRequestToQB_TxnID(TableNameQB, qbTableName.ItemReceipt, gIDKEYUpdating)
            ' Fills gStatusSeverity, gStatusMessage and gResponse from the reply, which the test
            ' below depends on.
            GetAttributes(TableNameQB)

            ' Processes the reply only when the status is not Error and the response text is not
            ' empty.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' Processing the response and save it locally
                itemReceiptList = New List(Of ItemReceipt)
                WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, False)

                ' Puts the UserData read from the database row onto the parsed receipt so the
                ' saved row keeps that value; if the reply held no receipt, First throws and the
                ' Catch below logs it.
                itemReceiptList.First.UserData = gUserData

                SendResponseToDatabase(itemReceiptList)
                gOperationResult = "Refreshed"
                ' Marks the row by TxnID with gOperationResult so it is not picked up as pending
                ' again.
                SetOperationFieldTxnID(TableNameDB, itemReceiptList.First.TxnID)

                RaiseEvent StatusEvent("Record refreshed on the database...")

            Else
                ' The no-match message gets an extra warning, but the error entry and NewError
                ' below are still written.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database ItemReceipt Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one receipt in QuickBooks and, if gRefreshDatabase is set, removes it and its child
    ''' rows locally.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempItemReceipt As ItemReceipt)

        Try

            ' In trial mode nothing is sent and no error is recorded; only a warning is logged.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempItemReceipt.TxnID, TableNameQB)
            ' The request is read from gXmlBuilder right after the delete call, so it is the XML
            ' that call built.
            gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest()))
            ' gResponseQBError is appended to the response text so any QuickBooks error text is
            ' kept with that TxnID.
            gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gResponse + gResponseQBError))

            ' A status code of "0" is treated as success; any other value goes to the error
            ' branch.
            If gStatusCode = "0" Then

                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemReceipt.TxnID, gMyName, False)

                If gRefreshDatabase Then
                    ' The parent row goes first, then each child table keyed by the receipt's
                    ' TxnID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempItemReceipt.TxnID, False)

                    DeleteChildRecordFromDB("linkedtxnret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempItemReceipt.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", _tempItemReceipt.TxnID)
                    ' Item lines inside group lines are keyed by the group line's TxnLineID, not
                    ' the receipt's TxnID, so they are removed one group at a time.
                    For Each itemList As ItemGroupLineRet In _tempItemReceipt.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", itemList.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemReceipt.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' With refresh off, the local rows stay as they are after a successful delete.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else

                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemReceipt. Record: " & _tempItemReceipt.TxnID & ". " & gStatusMessage, gMyName, False)

                ' Marks the row Error only when gSetOperationFieldToResult is set; otherwise its
                ' operation value is left unchanged.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception
            ' Exceptions are logged and reported here and not rethrown, so UpdateQB's per-record
            ' Catch does not see them and its loop continues.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


End Class
