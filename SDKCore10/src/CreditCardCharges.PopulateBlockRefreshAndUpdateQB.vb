' Copies credit card charge records between QuickBooks and the database through shared global
' state such as gCancel, gRetCount, gIteratorID, gStatusCode, gStatusMessage and
' gTxnLineItemIDKEY. PopulateBlock pulls every charge in iterator batches, walks each response
' into creditCardChargeList and sends that list to the database. RefreshFromQB can first handle
' transactions deleted in QuickBooks, then requests charges changed since the last run and
' collects their item ListIDs in gTxnLineItemIDKEY. UpdateQB reads pending rows marked for
' refresh, update, add or delete, attaches their line rows and dispatches each row by its
' Operation. Between steps the methods check gCancel, raise CancelEvent and return False.
Imports System.Reflection

Imports Enumerations
Imports System.Linq

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Name used in QuickBooks requests, trace calls, log text and NewError entries.
    ''' </summary>
    Public Const TableNameQB As String = "CreditCardCharge"
    ''' <summary>
    ''' Name used for database work: creating or clearing the table and selecting rows to update.
    ''' </summary>
    Public Const TableNameDB As String = "creditcardcharge"

    ''' <summary>
    ''' Full load in batches: the first request starts a QuickBooks iterator and the loop continues
    ''' it with gIteratorID until the count is reached. Returns True on completion and False on
    ''' cancel, on a missing database connection or on any exception, which is logged and recorded
    ''' through NewError.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            ' Counters start at zero on each run so progress is not carried over from a previous
            ' table or run.
            gRecordSent = 0
            mRecordCount = 0

            creditCardChargeList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True with an empty iterator id starts a new query, while the loop below passes False
            ' and gIteratorID to continue it; gRetCount and gIteratorRemainingCount are read after
            ' this call.
            Call GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCharge, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            Call WalkCreditCardChargeQueryRs(creditCardChargeList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is prepared only in "del" mode when gTableHasRecords is False: it is
            ' recreated when gCreateTablesFromScratch is True, otherwise its rows are deleted. Any
            ' other combination leaves the existing rows in place.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                Call gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The connection is opened after table preparation and before the first send; without
            ' it the run is cancelled and nothing is written.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            Call SendResponseToDatabase(creditCardChargeList)
            ' The total is the first batch plus what the iterator still holds, for example 500
            ' returned and 1200 remaining gives 1700, so with 500 per batch the loop runs until
            ' the count goes 500, 1000, 1500, 1700.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            ' mRecordCount counts records returned by QuickBooks, not rows confirmed written to
            ' the database.
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' The loop ends when the running count reaches the total, or when a batch comes back
            ' empty (records deleted meanwhile), since the count would not grow any more.
            While mRecordCount < gtotalRecord

                creditCardChargeList = New List(Of CreditCardCharge)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continues the same iterator, so the request must follow the first one in this
                ' method without another query starting in between.
                Call GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCharge, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is increased before the records are walked and sent, so a batch that
                ' later fails still counts toward the total.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                Call WalkCreditCardChargeQueryRs(creditCardChargeList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call SendResponseToDatabase(creditCardChargeList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            ' Reached only after the loop ends, either on the total or on an empty batch.
            Return True

        Catch ex As Exception
            ' Any failure inside the batches ends the whole populate, and batches already sent
            ' stay in the database.
            glog.LogEntry(gError, "Error Populating Block CreditCardCharge  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental refresh: optionally applies QuickBooks deletions, then requests changed charges
    ''' and writes them to the database. Returns True only when records came back with status "0"
    ''' and were sent; a "no matching object" result is logged as info but still returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing CreditCardCharge Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing CreditCardCharge Table.")

            gRecordSent = 0

            creditCardChargeList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletion handling runs before the refresh request, so ListIDs from deleted charges
            ' are in gTxnLineItemIDKEY before the ListIDs of refreshed charges are added.
            If gHandlesDeletedTxnFromQB = True Then
                Call HandlesDeletedTxnFromQB()
            End If

            Call SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.CreditCardCharge)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means the request produced nothing to parse, and gStatusMessage
            ' holds the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "CreditCardCharge: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' gStatusCode and gStatusMessage are read after this call: "-1" is an error, "0" means
            ' records came back, and any other code falls through to the message checks below.
            Call GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "CreditCardCharge: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                Call TraceRefreshSave(TableNameQB)
                Call WalkCreditCardChargeQueryRs(creditCardChargeList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord becomes the refreshed count here, unlike PopulateBlock, which
                ' derives it from the iterator.
                gtotalRecord = creditCardChargeList.Count
                gRecordSent = 0

                'Adding ItemRef ListID
                For Each CreditCardCharge As CreditCardCharge In creditCardChargeList
                    For Each ItemLineRet As ItemLineRet In CreditCardCharge.itemLineRetList
                        ' Empty ListIDs and ones already collected are skipped, so each item id
                        ' appears once in gTxnLineItemIDKEY.
                        If gTxnLineItemIDKEY.Contains(ItemLineRet.ItemRef_ListID) = False And ItemLineRet.ItemRef_ListID <> "" Then
                            gTxnLineItemIDKEY.Add(ItemLineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                'Looking for any missing ListID Values
                Dim _CreditCardCharge As New CreditCardCharge
                For Each CreditCardCharge As CreditCardCharge In creditCardChargeList
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", CreditCardCharge.TxnID)
                    Do While dataReaderObject.Read()
                        Dim _ItemLineRet As New ItemLineRet
                        _ItemLineRet.SetDataFromDB(dataReaderObject)
                        _CreditCardCharge.itemLineRetList.Add(_ItemLineRet)
                    Loop
                    dataReaderObject.Close()
                Next

                For Each ItemLineRet As ItemLineRet In _CreditCardCharge.itemLineRetList
                    ' This loop has no empty-string check, unlike the loop over the refreshed
                    ' lines above.
                    If gTxnLineItemIDKEY.Contains(ItemLineRet.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(ItemLineRet.ItemRef_ListID)
                    End If
                Next


                Call SendResponseToDatabase(creditCardChargeList)

                Return True
            End If

            ' Both "no matching object" messages mean nothing changed since the last run; they are
            ' logged as info and give False like a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "CreditCardCharge table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            If gStatusMessage = "CreditCardCharge table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' Any other status code or message is treated as an error.
            glog.LogEntry(gError, "Error Refreshing CreditCardCharge table. " & gStatusMessage, gMyName, False)

            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CreditCardCharge table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted charges, finds the ones not yet in the stored txndeleted
    ''' table, and adds the item ListIDs of their stored lines to gTxnLineItemIDKEY. Depending on
    ''' settings it then deletes the rows of every reported transaction and sends the deletion
    ''' records to the database. Errors are logged and not rethrown, so RefreshFromQB carries on
    ''' after a failure here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try

            Call SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.CreditCardCharge)
            Call GetAttributesTxnDeleted()

            ' Only status "0" leads to any work; other codes leave the database and
            ' gTxnLineItemIDKEY unchanged.
            If gStatusCode = "0" Then
                Call WalkTxnDeletedRetQueryRs()

                Dim TxnDeletedRetListFromDB As New List(Of TxnDeletedRet)
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                Do While dataReaderObject.Read()
                    Dim _TxnDeleted As New TxnDeletedRet
                    _TxnDeleted.SetDataFromDB(dataReaderObject)
                    TxnDeletedRetListFromDB.Add(_TxnDeleted)
                Loop
                dataReaderObject.Close()

                'Adding it deletedTxnListFromQB but not in deletedTxnListFromDB 
                Dim deletedTxnListDiff As New List(Of String)
                ' Set difference by TxnID, for example QuickBooks reporting A, B, C while the
                ' table holds A gives B and C; each QuickBooks entry is compared with every stored
                ' one.
                For Each deletedTxnFromQB In gTxnDeletedRetList
                    Dim exist As Boolean = False
                    For Each deletedTxnFromDB In TxnDeletedRetListFromDB
                        If deletedTxnFromQB.TxnID = deletedTxnFromDB.TxnID Then
                            exist = True
                            Exit For
                        End If
                    Next
                    If exist = False Then
                        deletedTxnListDiff.Add(deletedTxnFromQB.TxnID)
                    End If
                Next

                Dim deletedChargeList As New List(Of CreditCardCharge)
                For Each deletedTxnFromDiff In deletedTxnListDiff
                    ' Each new deletion gets its own holder charge filled only with item lines; a
                    ' TxnID with no stored lines gives an empty list and adds no ListIDs.
                    Dim CreditCardCharge As New CreditCardCharge
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", deletedTxnFromDiff)
                    Do While dataReaderObject.Read()
                        Dim _ItemLineRet As New ItemLineRet
                        _ItemLineRet.SetDataFromDB(dataReaderObject)
                        CreditCardCharge.itemLineRetList.Add(_ItemLineRet)
                    Loop
                    dataReaderObject.Close()
                    deletedChargeList.Add(CreditCardCharge)
                Next

                'Adding ItemRef ListID
                For Each CreditCardCharge As CreditCardCharge In deletedChargeList
                    For Each ItemLineRet As ItemLineRet In CreditCardCharge.itemLineRetList
                        ' Empty ListIDs are not filtered here, unlike the first loop in
                        ' RefreshFromQB.
                        If gTxnLineItemIDKEY.Contains(ItemLineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(ItemLineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                'Delete records from TxnDeletedRet list
                If gDeleteDeletedRecordsFromDatabase = True Then

                    ' Declared outside the loop with a starting value of True and passed to both
                    ' header deletes, then checked to decide whether the deletion is logged.
                    Dim txnDeleted As Boolean = True

                    ' Walks the whole QuickBooks list, not only the new differences, and removes
                    ' the child line rows before the charge row and the transaction row.
                    For Each TxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList

                        Call DeleteChildRecordFromDB("expenselineret", TxnDeletedRet.TxnID)
                        Call DeleteChildRecordFromDB("itemlineret", TxnDeletedRet.TxnID)
                        Call DeleteChildRecordFromDB("itemgrouplineret", TxnDeletedRet.TxnID)
                        Call DeleteTxnRecordFromDB(TableNameDB, TxnDeletedRet.TxnID, txnDeleted)
                        Call DeleteTxnRecordFromDB("transaction", TxnDeletedRet.TxnID, txnDeleted)

                        If txnDeleted = True Then
                            glog.LogEntry(gInfo, CStr(TxnDeletedRet.PrintData()), "TxnDeleted", False)
                        End If
                    Next
                End If

                'Sends deleted records to database
                If gSendDeletedRecordsToDatabase = True Then
                    ' Also uses the whole QuickBooks list, so transactions already stored in
                    ' txndeleted are sent again.
                    For Each TxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        Call SendTxnDeletedRecordsToDatabase(TxnDeletedRet)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB CreditCardCharge table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks: loads rows marked for refresh, update, add
    ''' and delete, attaches their expense and item lines, and runs the matching operation per row.
    ''' A failing row is logged and skipped; cancel or an outer exception returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. CreditCardCharge table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. CreditCardCharge table.")

            gRecordSent = 0

            ' Running index passed to AddRecords and ModRecords; it grows for every row, including
            ' failed or unmatched ones, so each row keeps a distinct position.
            Dim i As Integer = 1
            ' Request and response XML pairs are cleared per run so earlier tables do not mix into
            ' this one.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            creditCardChargeListToUpd = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Rows are gathered in the order refresh, update, add, delete, and the dispatch loop
            ' keeps that order; a reader that comes back as Nothing is skipped.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _creditCardCharge As New CreditCardCharge
                    _creditCardCharge.SetDataFromDB(dataReaderObject)
                    creditCardChargeListToUpd.Add(_creditCardCharge)
                Loop
                dataReaderObject.Close()
            End If 'Refresh

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _creditCardCharge As New CreditCardCharge
                    _creditCardCharge.SetDataFromDB(dataReaderObject)
                    creditCardChargeListToUpd.Add(_creditCardCharge)
                Loop
                dataReaderObject.Close()
            End If 'UPDATE

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _creditCardCharge As New CreditCardCharge
                    _creditCardCharge.SetDataFromDB(dataReaderObject)
                    creditCardChargeListToUpd.Add(_creditCardCharge)
                Loop
                dataReaderObject.Close()
            End If 'ADD

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _creditCardCharge As New CreditCardCharge
                    _creditCardCharge.SetDataFromDB(dataReaderObject)
                    creditCardChargeListToUpd.Add(_creditCardCharge)
                Loop
                dataReaderObject.Close()
            End If 'DELETE

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each CreditCardCharge As CreditCardCharge In creditCardChargeListToUpd

                ' Expense and item lines are attached to each charge before dispatch, so the add
                ' and modify calls have the full line set.
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", CreditCardCharge.TxnID)

                Do While dataReaderObject.Read()
                    Dim _ExpenseLineRet As New ExpenseLineRet
                    _ExpenseLineRet.SetDataFromDB(dataReaderObject)
                    CreditCardCharge.expenseLineRetList.Add(_ExpenseLineRet)
                Loop
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", CreditCardCharge.TxnID)

                Do While dataReaderObject.Read()
                    Dim _ItemLineRet As New ItemLineRet
                    _ItemLineRet.SetDataFromDB(dataReaderObject)
                    CreditCardCharge.itemLineRetList.Add(_ItemLineRet)
                Loop
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            RaiseEvent StatusEvent("Database queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The counts come from the table entry named by gCurrentTableNameDB, not by
            ' TableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each CreditCardCharge As CreditCardCharge In creditCardChargeListToUpd
                Try
                    ' Set before dispatch so the called methods and the error entry below refer to
                    ' the current row.
                    gIDKEYUpdating = CreditCardCharge.TxnID
                    gUserData = CreditCardCharge.UserData

                    ' Operation is matched as exact lowercase text; a row with any other value
                    ' runs no operation but still increments i.
                    If CreditCardCharge.Operation = "delete" Then
                        DeleteRecords(CreditCardCharge)
                    End If

                    If CreditCardCharge.Operation = "add" Then
                        AddRecords(CreditCardCharge, i)
                    End If

                    If CreditCardCharge.Operation = "update" Then
                        ModRecords(CreditCardCharge, i)
                    End If

                    If CreditCardCharge.Operation = "refresh" Then
                        RefreshRecords(CreditCardCharge)
                    End If

                    i += 1

                Catch ex As Exception
                    ' Continue For skips the cancel check below, so a cancel is noticed only after
                    ' the next row that succeeds.
                    i += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCharge table. TxnID:" & CreditCardCharge.TxnID & ". " & ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The trace is saved only when every row has been processed without cancellation.
            Call TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCharge table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

End Class
