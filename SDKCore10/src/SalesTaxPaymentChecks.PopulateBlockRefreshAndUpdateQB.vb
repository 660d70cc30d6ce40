' Moves sales tax payment check transactions between QuickBooks and the local database in three
' ways: a full load in batches, a refresh of changed records, and a push of locally flagged
' changes back to QuickBooks. PopulateBlock and RefreshFromQB query QuickBooks, parse the reply
' into salesTaxPaymentCheckList through WalkSalesTaxPaymentCheckQueryRs, and write that list with
' SendResponseToDatabase. UpdateQB goes the other way: it reads pending rows into
' salesTaxPaymentCheckListToUpd, attaches their line rows, and sends each one to a handler chosen
' by its Operation value. The methods share global state such as gCancel, gRetCount, gStatusCode,
' gStatusMessage, gResponse and gIDKEYUpdating, which the query calls set and later steps read, so
' each query must run before its results are checked. Between most stages a set gCancel raises
' CancelEvent and the method stops, returning False where it has a result.
Imports Enumerations
Partial Public Class SalesTaxPaymentChecks

    'private 

    ''' <summary>
    ''' Populate the SalesTaxPaymentCheck table on the database, to be used locally.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Counters and the list start fresh so totals and records from an earlier run do not
            ' carry into this one.
            gRecordSent = 0
            mRecordCount = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True marks the opening request; batches inside the loop pass False together with
            ' gIteratorID instead.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesTaxPaymentChecks, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, "")
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only in "del" mode and only when gTableHasRecords is False: it
            ' is rebuilt with CreateTable when gCreateTablesFromScratch is set, and emptied with
            ' DeleteRecordFromDB otherwise. Any other gAppendData value keeps the existing rows.
            ' This runs after the first batch is fetched and parsed, so a cancel before this point
            ' leaves the table untouched.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The connection is opened only after the table is prepared. If it fails, the method
            ' logs the failure and raises CancelEvent, then returns False without recording an
            ' error entry.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            SendResponseToDatabase(salesTaxPaymentCheckList)
            ' The first batch sets the expected total: returned rows plus what the iterator still
            ' holds. For example, 500 returned and 1200 remaining gives 1700, so the loop runs
            ' until mRecordCount reaches 1700 or a batch comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount counts rows returned by QuickBooks, not rows written. With a total of
            ' 1700 and batches of 500, 500, 500 and 200, it reads 500, 1000, 1500 and then 1700,
            ' which ends the loop.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString())
            While mRecordCount < gtotalRecord
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)()
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, qbTableName.SalesTaxPaymentChecks, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The returned count is added before the zero test. An empty batch adds nothing
                ' and breaks the loop, so the loop cannot run forever when fewer rows arrive than
                ' the first batch predicted.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, "")
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(salesTaxPaymentCheckList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block SalesTaxPaymentCheck  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Refresh SalesTaxPaymentCheck table from QuickBooks
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' True is returned only when QuickBooks answers with status code "0" and the records are
        ' sent. Every other outcome returns False, including the case where nothing has changed.
        Try
            glog.LogEntry(gInfo, "Refreshing SalesTaxPaymentCheck Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing SalesTaxPaymentCheck Table.")
            gRecordSent = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are handled before the refresh query, so removals are applied
            ' before changed records are written.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesTaxPaymentChecks)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means no reply came back. gStatusMessage then carries the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "SalesTaxPaymentCheck: " & gStatusMessage, gMyName)
                Return False
            End If
            ' GetAttributes runs before the branches below because they read the gStatusCode and
            ' gStatusMessage it sets.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "SalesTaxPaymentCheck: " & gStatusMessage, gMyName)
                Return False
            ElseIf gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, "")
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' A refresh arrives as one response, so the whole list is the total, and the sent
                ' counter restarts at zero.
                gtotalRecord = salesTaxPaymentCheckList.Count
                gRecordSent = 0
                SendResponseToDatabase(salesTaxPaymentCheckList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesTaxPaymentCheck table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "SalesTaxPaymentCheck table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            ElseIf gStatusMessage.Contains("This request is not supported") Then
                glog.LogEntry(gWarning, "Could not refresh SalesTaxPaymentCheck Table. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing SalesTaxPaymentCheck table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles the txn record been deleted on quickbooks
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        ' Errors are logged and swallowed here, so RefreshFromQB carries on with its refresh query
        ' even if deleted-record handling fails.
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.SalesTaxPaymentChecks)
            GetAttributesTxnDeleted()
            ' Only status code "0" processes deletions. Any other status leaves the database
            ' unchanged.
            If gStatusCode = "0" Then
                ' This fills gTxnDeletedRetList, which both loops below iterate.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim noError As Boolean = True
                    For Each txnDeletedRetFromTheList In gTxnDeletedRetList
                        'Delete childs
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", txnDeletedRetFromTheList.TxnID)
                        ' A delete that throws leaves its flag as passed in, so each starts False.
                        noError = False
                        ' The result of the child delete above is not checked, so whether the
                        ' entry is logged depends only on this delete and the one from the shared
                        ' "transaction" table below.
                        DeleteTxnRecordFromDB(TableNameDB, txnDeletedRetFromTheList.TxnID, noError)
                        Dim noErrorTxn As Boolean = False
                        DeleteTxnRecordFromDB("transaction", txnDeletedRetFromTheList.TxnID, noErrorTxn)
                        ' The entry is written under the "TxnDeleted" source, separate from the
                        ' usual gMyName, and only when both deletes report success.
                        If noError And noErrorTxn Then
                            'Log deleted transaction records here
                            glog.LogEntry(gInfo, txnDeletedRetFromTheList.PrintData, "TxnDeleted")
                        End If
                    Next
                End If
                ' This is independent of the deletion flag: both can run over the same list, one
                ' removing rows and this one recording them.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each deletedTxnRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(deletedTxnRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Update records to  QuickBooks
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' Rows are gathered in four groups in a fixed order (refresh, update, add, delete) into
        ' one list. The loop below then handles them in that same order.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesTaxPaymentCheck table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesTaxPaymentCheck table.")
            gRecordSent = 0
            ' count starts at 1 and rises for every record, including skipped or failed ones, so
            ' AddRecords and ModRecords each receive the record's 1-based position in the list.
            Dim count As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()
            salesTaxPaymentCheckListToUpd = New List(Of SalesTaxPaymentCheck)()
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' dataReaderObject is reused for every query, so each reader is closed before the next
            ' one opens. A Nothing reader skips that group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempsalesTaxPaymentCheck As New SalesTaxPaymentCheck()
                    tempsalesTaxPaymentCheck.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(tempsalesTaxPaymentCheck)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempsalesTaxPaymentCheck As New SalesTaxPaymentCheck()
                    tempsalesTaxPaymentCheck.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(tempsalesTaxPaymentCheck)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempsalesTaxPaymentCheck As New SalesTaxPaymentCheck()
                    tempsalesTaxPaymentCheck.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(tempsalesTaxPaymentCheck)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim tempsalesTaxPaymentCheck As New SalesTaxPaymentCheck()
                    tempsalesTaxPaymentCheck.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(tempsalesTaxPaymentCheck)
                End While
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            For Each salesTaxPaymentCheckItem In salesTaxPaymentCheckListToUpd
                ' Line rows are loaded by TxnID into each record's
                ' salesTaxPaymentCheckLineRetList, so every header carries its lines before any
                ' operation runs.
                dataReaderObject = GetDataRecordsByTableChildName("salestaxpaymentchecklineret", salesTaxPaymentCheckItem.TxnID)
                While dataReaderObject.Read()
                    Dim tempsalesTaxPaymentCheckLineRet As New SalesTaxPaymentCheckLineRet()
                    tempsalesTaxPaymentCheckLineRet.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckItem.salesTaxPaymentCheckLineRetList.Add(tempsalesTaxPaymentCheckLineRet)
                End While
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' These counts are read from the table-list entry for gCurrentTableNameDB, not from
            ' the rows gathered above.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount
            For Each salesTaxPaymentCheckRecord In salesTaxPaymentCheckListToUpd
                Try
                    ' These globals are set before dispatch because RefreshRecords builds its
                    ' request from gIDKEYUpdating and uses gUserData, and the error path records
                    ' gIDKEYUpdating.
                    gIDKEYUpdating = salesTaxPaymentCheckRecord.TxnID
                    gUserData = salesTaxPaymentCheckRecord.UserData
                    ' Operation is compared with exact lowercase strings. A record with any other
                    ' value triggers no handler but still advances count.
                    If salesTaxPaymentCheckRecord.Operation = "delete" Then
                        DeleteRecords(salesTaxPaymentCheckRecord)
                    End If
                    If salesTaxPaymentCheckRecord.Operation = "add" Then
                        AddRecords(salesTaxPaymentCheckRecord, count)
                    End If
                    If salesTaxPaymentCheckRecord.Operation = "update" Then
                        ModRecords(salesTaxPaymentCheckRecord, count)
                    End If
                    If salesTaxPaymentCheckRecord.Operation = "refresh" Then
                        RefreshRecords(salesTaxPaymentCheckRecord)
                    End If
                    count += 1
                Catch ex As Exception
                    count += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxPaymentCheck table. TxnID:" & salesTaxPaymentCheckRecord.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' A cancel is checked after each record, so records later in the list are left
                ' untouched.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The update trace is saved only when every record has been visited without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Refresh records from quickbooks and load back to database
    ''' </summary>
    ''' <param name="_tempSalesTaxPaymentCheck"></param>
    Private Sub RefreshRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck)
        ' The parameter supplies only the TxnID for the error log. The request itself uses
        ' gIDKEYUpdating, which UpdateQB set from the same record.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesTaxPaymentChecks, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Any reply whose severity is not "Error" is accepted, warnings included, as long as
            ' the response text is not empty.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)()
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, gResponse)
                ' The user data read from the database row is copied onto the refreshed record so
                ' it is written back with it. If parsing yields no record, First throws and the
                ' catch below records the error.
                salesTaxPaymentCheckList.First().UserData = gUserData
                SendResponseToDatabase(salesTaxPaymentCheckList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, salesTaxPaymentCheckList.First().TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                'Insert log if table is empty or if refresh is not supported
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "SalesTaxPaymentCheck is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database SalesTaxPaymentCheck Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
