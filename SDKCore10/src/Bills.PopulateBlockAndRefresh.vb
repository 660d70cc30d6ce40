' Copies QuickBooks bills into a database table, either as a full populate in batches or as a
' refresh, and handles bills that QuickBooks reports as deleted. PopulateBlock pages through the
' query with an iterator, parsing each response into billList through WalkBillQueryRs and sending
' it with SendResponseToDatabase. RefreshFromQB may run HandlesDeletedTxnFromQB first, then
' gathers item, purchase order and vendor IDs into shared global lists before sending. Shared
' values such as gResponse, gRetCount, gIteratorID, gStatusCode and gStatusMessage are read right
' after the query and attribute calls that precede them. Cancels and exceptions return False, and
' exceptions are logged and recorded through NewError.
Imports Enumerations
Partial Public Class Bills

    ''' <summary>
    ''' Returns True once the loop ends, whether it reached the total or got an empty batch, and
    ''' False on cancel, a failed connection or any exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            ' Resets the counters so a repeated populate does not carry totals from an earlier
            ' run.
            gRecordSent = 0
            mRecordCount = 0
            billList = New List(Of Bill)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If SDKCore10.gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts the query with True and an empty iterator ID, while later batches pass False
            ' and gIteratorID.
            Call SDKCore10.GetRecordAndDataStart(Bills.TableNameQB, qbTableName.Bill, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If SDKCore10.gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            Call WalkBillQueryRs(billList, SDKCore10.gResponse, False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If SDKCore10.gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is prepared only in "del" mode on a table with no records: it is recreated
            ' when gCreateTablesFromScratch is set, or its rows are deleted otherwise; every other
            ' case appends to existing rows.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                Call DeleteRecordFromDB(Bills.TableNameDB, True)
            Else
                'do nothing
            End If

            ' The connection is opened after table preparation and before any rows are sent; if it
            ' fails the run is cancelled.
            If SDKCore10.OpenDatabaseConnection = False Then
                glog.LogEntry(gError, "Error Populating Bill Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            Call SendResponseToDatabase(billList)
            ' Integer.Parse throws on an empty or non-numeric count, which lands in the Catch
            ' block and returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            Call SDKCore10.TracePopulateSave(Bills.TableNameQB, mRecordCount.ToString())
            ' The total is fixed from the first batch as returned plus remaining. For example, 500
            ' returned and 1,200 remaining gives 1,700, and later batches continue the same
            ' iterator by gIteratorID until the running count reaches that total, or a batch
            ' comes back empty.
            While mRecordCount < gtotalRecord
                ' A new list per batch keeps bills from earlier batches from being sent again.
                billList = New List(Of Bill)()

                RaiseEvent StatusEvent("Querying QuickBooks")
                If SDKCore10.gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call SDKCore10.GetRecordAndDataStart(Bills.TableNameQB, qbTableName.Bill, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If SDKCore10.gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before the zero check, so an empty batch ends the loop
                ' without parsing or sending anything.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                Call WalkBillQueryRs(billList, SDKCore10.gResponse, False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If SDKCore10.gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Call SendResponseToDatabase(billList)
                Call SDKCore10.TracePopulateSave(Bills.TableNameQB, mRecordCount.ToString())
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block " + TableNameQB + "  Table. " + ex.Message + ". Method: PopulateBlock", gMyName, False)
            Call SDKCore10.NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the status code is "0" and the bills were sent; a "no matching
    ''' object" reply, meaning nothing changed, also returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try 'to catch errors

            glog.LogEntry(gInfo, "Refreshing Bill Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Bill Table.")

            gRecordSent = 0
            billList = New List(Of Bill)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted bills are handled before the refresh request, so their stored item lines are
            ' read before any deletion below.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If

            Call SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Bill)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If SDKCore10.gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response is treated as an unsupported table or one open in QuickBooks at
            ' query time.
            If gResponse = "" Then
                glog.LogEntry(gError, "Bill: " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "RefreshFromQB", "Table is not supported for your version of QuickBooks or it was open on QuickBooks at the moment that was queried.", "")
                Return False
            End If

            ' The status checks that follow read gStatusCode and gStatusMessage after this call.
            Call SDKCore10.GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Bill: " + gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                Call SDKCore10.TraceRefreshSave(Bills.TableNameQB)
                Call WalkBillQueryRs(billList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total is the size of this single response, since the refresh does not page.
                gtotalRecord = billList.Count
                gRecordSent = 0

                For Each billClass As Bill In billList
                    For Each iltr As ItemLineRet In billClass.itemLineRetList
                        ' Keeps gTxnLineItemIDKEY free of duplicates and empty item IDs.
                        If gTxnLineItemIDKEY.Contains(iltr.ItemRef_ListID) = False And iltr.ItemRef_ListID <> "" Then
                            gTxnLineItemIDKEY.Add(iltr.ItemRef_ListID)
                        End If
                    Next
                    For Each ltr As LinkedTxn In billClass.linkedTxnList
                        If ltr.TxnType = "PurchaseOrder" Then
                            ' Purchase order IDs are added with no duplicate check, so one order
                            ' linked to two bills appears twice.
                            gTxnBillLinkedIDKEY.Add(ltr.TxnID)
                        End If
                    Next

                    'vendor add that are not in vendor table.
                    If gVendorLinkedToBill.Contains(billClass.VendorRef_ListID) = False Then
                        ' Vendor IDs are kept unique, but an empty vendor ID can be added once.
                        gVendorLinkedToBill.Add(billClass.VendorRef_ListID)
                    End If

                Next

                ' One Bill instance outside the loop collects the stored item lines of every
                ' refreshed bill, so the loop below sees them all together.
                Dim updateBill As New Bill
                For Each billClass As Bill In billList
                    ' Reads item lines already stored for each bill, so item IDs from the previous
                    ' version of a bill are collected too.
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", billClass.TxnID)
                    Do While dataReaderObject.Read()
                        Dim _ItemLineRet As New ItemLineRet
                        _ItemLineRet.SetDataFromDB(dataReaderObject)
                        updateBill.itemLineRetList.Add(_ItemLineRet)
                    Loop
                    dataReaderObject.Close()
                Next


                ' Unlike the check on incoming lines, stored lines with an empty item ID are added
                ' here.
                For Each itemlinereceipt As ItemLineRet In updateBill.itemLineRetList
                    If gTxnLineItemIDKEY.Contains(itemlinereceipt.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(itemlinereceipt.ItemRef_ListID)
                    End If
                Next

                SendResponseToDatabase(billList)
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Bill table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Bill table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                NewError(TableNameQB, "RefreshFromQB", gStatusMessage, "")
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Bill table. " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "RefreshFromQB", gStatusMessage, "")
                Return False
            End If
        Catch ex As Exception

            glog.LogEntry(gError, "Error Refreshing Bill table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Errors are logged and not rethrown, so RefreshFromQB carries on with the refresh after a
    ''' failure here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            Call SDKCore10.SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Bill)
            Call SDKCore10.GetAttributesTxnDeleted()

            ' Any non-zero status, including a reply with no deleted bills, leaves without
            ' touching the database.
            If gStatusCode <> "0" Then
                Return
            End If

            ' The loops below read gTxnDeletedRetList after this call.
            Call SDKCore10.WalkTxnDeletedRetQueryRs()
            'compare with db data.
            Dim _txnDeletedRetListFromDB As New List(Of TxnDeletedRet)
            dataReaderObject = GetDataRecordsByTableName("txndeleted")
            Do While dataReaderObject.Read()
                Dim _txnDeletedRet As New TxnDeletedRet
                _txnDeletedRet.SetDataFromDB(dataReaderObject)
                _txnDeletedRetListFromDB.Add(_txnDeletedRet)
            Loop
            dataReaderObject.Close()

            'keep only the deleted transactions that are not yet recorded in the database.
            Dim _txnListDeletedFromQB As New List(Of String)
            ' Linear search against the stored list; for example, 3 IDs from QuickBooks with 2
            ' already in txndeleted leaves 1 ID to process.
            For Each _txnQB As TxnDeletedRet In gTxnDeletedRetList
                Dim foundInDB As Boolean = False
                For Each _txnDB As TxnDeletedRet In _txnDeletedRetListFromDB
                    If _txnQB.TxnID = _txnDB.TxnID Then
                        foundInDB = True
                        Exit For
                    End If
                Next
                If foundInDB = False Then
                    _txnListDeletedFromQB.Add(_txnQB.TxnID)
                End If
            Next

            Dim billListFromDB As New List(Of Bill)
            ' Item lines are read only for newly deleted IDs, and before the delete calls below
            ' remove those rows.
            For Each ele As String In _txnListDeletedFromQB
                Dim _Bill As New Bill
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", ele)
                Do While dataReaderObject.Read()
                    Dim _ItemLineRet As New ItemLineRet
                    _ItemLineRet.SetDataFromDB(dataReaderObject)
                    _Bill.itemLineRetList.Add(_ItemLineRet)
                Loop

                dataReaderObject.Close()
                billListFromDB.Add(_Bill)
            Next

            ' Adds the item IDs of the deleted bills to gTxnLineItemIDKEY, skipping duplicates.
            For Each compare As Bill In billListFromDB
                For Each itemlinereceipt As ItemLineRet In compare.itemLineRetList
                    If gTxnLineItemIDKEY.Contains(itemlinereceipt.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(itemlinereceipt.ItemRef_ListID)
                    End If
                Next
            Next

            'compare records and delete or send txn deleted to database depending on dev's choice
            If gDeleteDeletedRecordsFromDatabase = True Then
                ' The deletion pass covers every entry in gTxnDeletedRetList, not only the new
                ' ones found above.
                Dim bolFirstDeletion As Boolean = True
                For Each txnRet As TxnDeletedRet In gTxnDeletedRetList
                    ' Child tables are cleared before the bill and transaction rows for the same
                    ' TxnID.
                    DeleteChildRecordFromDB("linkedtxnret", txnRet.TxnID)
                    DeleteChildRecordFromDB("expenselineret", txnRet.TxnID)
                    DeleteChildRecordFromDB("itemlineret", txnRet.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", txnRet.TxnID)
                    Call DeleteTxnRecordFromDB(TableNameDB, txnRet.TxnID, bolFirstDeletion)
                    Call DeleteTxnRecordFromDB("transaction", txnRet.TxnID, bolFirstDeletion)
                    ' The entry is logged only while bolFirstDeletion is still True after the two
                    ' delete calls.
                    If bolFirstDeletion = True Then
                        Call glog.LogEntry(gInfo, CStr(txnRet.PrintData()), "TxnDeleted", False)
                    End If
                Next
            End If

            'add record to db
            If gSendDeletedRecordsToDatabase = True Then
                ' Every deleted entry is sent, including those already present in the txndeleted
                ' table.
                For Each txnRet As TxnDeletedRet In gTxnDeletedRetList
                    SendTxnDeletedRecordsToDatabase(txnRet)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Bill table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

End Class
