' Copies ItemReceipt transactions from QuickBooks into the database, either as a full load fetched
' page by page (PopulateBlock) or as an incremental refresh (RefreshFromQB). A refresh can first
' process transactions that QuickBooks reports as deleted. The methods share the itemReceiptList
' field, the dataReaderObject reader and globals such as gCancel, gRetCount, gIteratorID,
' gStatusCode and gStatusMessage, which the query helpers leave behind for the next step to read.
' Purchase order TxnIDs and item ListIDs found along the way are added to
' gPurchaseOrderTxnIDsLinkedToItemReceipts and gTxnLineItemIDKEY, which stay filled after these
' methods return. gCancel is checked between stages, and a set flag raises CancelEvent and returns
' False.
Imports Enumerations
Imports System.Data.SqlClient

Partial Public Class ItemReceipts


    ''' <summary>
    ''' Fetches the first page, prepares the table, then fetches and sends further pages until the
    ''' running count reaches the total. For example, a first page of 500 with 1200 remaining gives
    ''' a total of 1700, which pages of 500, 500 and 200 reach. Returns True only when the loop
    ''' ends. It returns False on cancel, on a failed connection or on any exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Dim mComment As String

        Try

            ' Both counters restart at zero so totals from an earlier run do not stop the paging
            ' loop early.
            gRecordSent = 0
            mRecordCount = 0

            ' A new list is made for every page so that rows already sent are not sent again.
            itemReceiptList = New List(Of ItemReceipt)

            mComment = "Querying QuickBooks"
            RaiseEvent StatusEvent(mComment)

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The True flag and empty iterator ID start a new iteration. The counts and iterator
            ' ID read further down come from the globals after this call.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, True, "")

            mComment = "QuickBooks Queried"
            RaiseEvent StatusEvent(mComment)

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The walk fills itemReceiptList from the last response, so it must follow the query.
            WalkItemReceiptQueryRs(itemReceiptList, "", False, False)


            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Table preparation happens only in "del" mode when gTableHasRecords is False. It
            ' either rebuilds the table or deletes its rows, and it runs after the first page is
            ' fetched but before anything is sent. In any other mode new rows are added to what is
            ' already stored.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' SendResponseToDatabase needs this open connection. A failure is treated like a
            ' cancel so the caller sees CancelEvent.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(itemReceiptList)


            ' The total is the first page plus what the iterator still holds. A non-numeric count
            ' makes Integer.Parse throw, which lands in the Catch and returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord

                itemReceiptList = New List(Of ItemReceipt)

                mComment = "Querying QuickBooks"
                RaiseEvent StatusEvent(mComment)

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continuation pages pass False and the stored gIteratorID, so they resume the
                ' iteration begun by the first request instead of starting over.
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, False, gIteratorID)

                mComment = "QuickBooks Queried"
                RaiseEvent StatusEvent(mComment)

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is advanced as soon as the page arrives, before it is walked or sent.
                ' An empty page ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(itemReceiptList)
                ' The trace records the running count, which includes every page received so far.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            Return True

        Catch ex As Exception
            ' Any exception is both logged and recorded through NewError before False is returned.
            glog.LogEntry(gError, "Error Populating Block ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Optionally clears deleted receipts first, then requests changed receipts and checks the
    ''' response. It collects linked purchase order and item IDs, then sends the receipts. Only
    ''' status code "0" leads to True. An empty response, status "-1", the no-match messages and any
    ''' other status all return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Refreshing ItemReceipt Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemReceipt Table.")

            gRecordSent = 0


            itemReceiptList = New List(Of ItemReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted receipts are handled before the refresh request, so their stored rows are
            ' gone before new data is written.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemReceipt)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means the request produced nothing to parse, and gStatusMessage is
            ' logged as the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' GetAttributes sets the gStatusCode and gStatusMessage that the branches below test.
            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                Return False
            ElseIf gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total for this refresh is the number of receipts walked from the single
                ' response, and the sent count restarts at zero.
                gtotalRecord = itemReceiptList.Count
                gRecordSent = 0


                ' Purchase order IDs come from two places: header links whose TxnType is
                ' "PurchaseOrder", and each item line's LinkedTxnID. Empty IDs are skipped and
                ' Contains prevents duplicates, so a receipt that links PO "A" in both places adds
                ' "A" once.
                For Each ir As ItemReceipt In itemReceiptList

                    For Each lkt As LinkedTxn In ir.linkedTxnList
                        If lkt.TxnType = "PurchaseOrder" Then
                            If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(lkt.TxnID) = False And lkt.TxnID <> "" Then
                                gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(lkt.TxnID)
                            End If
                        End If
                    Next
                    For Each lrt As ItemLineRet In ir.itemLineRetList
                        If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(lrt.LinkedTxnID) = False And lrt.LinkedTxnID <> "" Then
                            gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(lrt.LinkedTxnID)
                        End If
                    Next

                Next

                ' Every non-empty item ListID on the incoming lines is gathered once into
                ' gTxnLineItemIDKEY.
                For Each itemrcptList As ItemReceipt In itemReceiptList
                    For Each itemLine As ItemLineRet In itemrcptList.itemLineRetList
                        If gTxnLineItemIDKEY.Contains(itemLine.ItemRef_ListID) = False And itemLine.ItemRef_ListID <> "" Then
                            gTxnLineItemIDKEY.Add(itemLine.ItemRef_ListID)
                        End If

                    Next

                Next

                ' One ItemReceipt object gathers all item lines currently stored for these
                ' receipts. Items on lines that are about to be replaced are therefore also added
                ' to gTxnLineItemIDKEY.
                Dim ExpenseLine As New ItemReceipt

                For Each itemRcpt As ItemReceipt In itemReceiptList
                    ' The shared reader is closed after each receipt because the next query
                    ' reassigns dataReaderObject.
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", itemRcpt.TxnID)
                    While dataReaderObject.Read

                        Dim mLine As New ItemLineRet
                        mLine.SetDataFromDB(dataReaderObject)
                        ExpenseLine.itemLineRetList.Add(mLine)

                    End While

                    dataReaderObject.Close()

                Next

                For Each line As ItemLineRet In ExpenseLine.itemLineRetList

                    If gTxnLineItemIDKEY.Contains(line.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(line.ItemRef_ListID)
                    End If
                Next

                ' The receipts are sent only after both ID lists are built.
                SendResponseToDatabase(itemReceiptList)

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This message means nothing changed since the last run. It is logged as
                ' information, but the method still returns False.
                glog.LogEntry(gInfo, "ItemReceipt table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False

            ElseIf gStatusMessage = "ItemReceipt table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            ' Any status code other than "-1" or "0" whose message matches neither text above ends
            ' here.
            glog.LogEntry(gError, "Error Refreshing ItemReceipt table. " & gStatusMessage, gMyName, False)

            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries ItemReceipt deletions from QuickBooks and compares them with the txndeleted table.
    ''' For deletions not yet recorded, it gathers item ListIDs from their stored item lines.
    ''' Depending on two flags it then removes stored rows and records the deletions. Exceptions are
    ''' logged and not rethrown, so RefreshFromQB continues after a failure here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ItemReceipt)

            GetAttributesTxnDeleted()

            ' Only status "0" is processed. Any other status leaves the database untouched with
            ' nothing logged.
            If gStatusCode = "0" Then

                ' The loops below read gTxnDeletedRetList after this walk.
                WalkTxnDeletedRetQueryRs()

                Dim dbTxnDeletedRetList As New List(Of TxnDeletedRet)

                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read

                    Dim mTxnDeleted As New TxnDeletedRet
                    mTxnDeleted.SetDataFromDB(dataReaderObject)
                    dbTxnDeletedRetList.Add(mTxnDeleted)

                End While

                dataReaderObject.Close()


                Dim qbTxnDeletedRetList As New List(Of String)

                ' The GoTo skips a QuickBooks TxnID that already appears in the txndeleted table.
                ' If QuickBooks reports T1 and T2 and the table holds T1, only T2 is kept.
                For Each qbTxnDeleted As TxnDeletedRet In gTxnDeletedRetList

                    For Each dbTxnDeleted As TxnDeletedRet In dbTxnDeletedRetList
                        If qbTxnDeleted.TxnID = dbTxnDeleted.TxnID Then
                            GoTo NextqbTxnDeleted
                        End If
                    Next

                    qbTxnDeletedRetList.Add(qbTxnDeleted.TxnID)
NextqbTxnDeleted:
                Next


                Dim ExpenseLineList As New List(Of ItemReceipt)

                ' These item lines are read while still stored, which must come before the delete
                ' block below removes them.
                For Each txnDeleted As String In qbTxnDeletedRetList
                    Dim ExpenseLine As New ItemReceipt

                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", txnDeleted)
                    While dataReaderObject.Read

                        Dim mLine As New ItemLineRet
                        mLine.SetDataFromDB(dataReaderObject)
                        ExpenseLine.itemLineRetList.Add(mLine)

                    End While

                    dataReaderObject.Close()

                    ExpenseLineList.Add(ExpenseLine)
                Next

                For Each expLine As ItemReceipt In ExpenseLineList
                    For Each line As ItemLineRet In expLine.itemLineRetList

                        If gTxnLineItemIDKEY.Contains(line.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(line.ItemRef_ListID)
                        End If
                    Next
                Next


                ' Deletion works on every TxnID QuickBooks reported, not only the newly seen ones
                ' kept above.
                If gDeleteDeletedRecordsFromDatabase = True Then

                    ' OKToDelete starts True and is passed to the transaction deletes. It is
                    ' checked afterwards to decide whether the deletion is logged.
                    Dim OKToDelete As Boolean = True

                    Dim DeleteLine As New ItemReceipt

                    Dim DeleteList As New List(Of ItemReceipt)
                    ' Linked transactions, expense lines and item lines are loaded before deletion
                    ' so purchase order IDs can still be harvested from them.
                    For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList

                        DeleteLine = New ItemReceipt

                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", txnDeleted.TxnID)
                        While dataReaderObject.Read

                            Dim mLine As New LinkedTxn
                            mLine.SetDataFromDB(dataReaderObject)
                            DeleteLine.linkedTxnList.Add(mLine)

                        End While

                        dataReaderObject.Close()

                        dataReaderObject = GetDataRecordsByTableChildName("expenselineret", txnDeleted.TxnID)
                        While dataReaderObject.Read

                            Dim mLine As New ExpenseLineRet
                            mLine.SetDataFromDB(dataReaderObject)
                            DeleteLine.expenseLineRetList.Add(mLine)

                        End While

                        dataReaderObject.Close()

                        dataReaderObject = GetDataRecordsByTableChildName("itemlineret", txnDeleted.TxnID)
                        While dataReaderObject.Read

                            Dim mLine As New ItemLineRet
                            mLine.SetDataFromDB(dataReaderObject)
                            DeleteLine.itemLineRetList.Add(mLine)

                        End While

                        dataReaderObject.Close()

                        DeleteList.Add(DeleteLine)
                    Next


                    ' This uses the same purchase order collection rule as RefreshFromQB, applied
                    ' to the receipts about to be deleted.
                    For Each itemRcpt As ItemReceipt In DeleteList

                        For Each lkt As LinkedTxn In itemRcpt.linkedTxnList
                            If lkt.TxnType = "PurchaseOrder" Then
                                If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(lkt.TxnID) = False And lkt.TxnID <> "" Then
                                    gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(lkt.TxnID)
                                End If
                            End If
                        Next
                        For Each lrt As ItemLineRet In itemRcpt.itemLineRetList
                            If gPurchaseOrderTxnIDsLinkedToItemReceipts.Contains(lrt.LinkedTxnID) = False And lrt.LinkedTxnID <> "" Then
                                gPurchaseOrderTxnIDsLinkedToItemReceipts.Add(lrt.LinkedTxnID)
                            End If
                        Next

                    Next


                    ' Child rows are removed first, then the items rows, then the ItemReceipt and
                    ' transaction rows for the same TxnID.
                    For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        DeleteChildRecordFromDB("linkedtxnret", txnDeleted.TxnID)
                        DeleteChildRecordFromDB("expenselineret", txnDeleted.TxnID)
                        DeleteChildRecordFromDB("itemlineret", txnDeleted.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", txnDeleted.TxnID)
                        DeleteListRecordFromDB("items", txnDeleted.TxnID, False)
                        DeleteTxnRecordFromDB(TableNameDB, txnDeleted.TxnID, OKToDelete)
                        DeleteTxnRecordFromDB("transaction", txnDeleted.TxnID, OKToDelete)
                        If OKToDelete Then
                            glog.LogEntry(gInfo, CStr(txnDeleted.PrintData), "TxnDeleted", False)
                        End If

                    Next

                End If

                ' Recording deletions is independent of the delete flag, so either, both or
                ' neither may run.
                If gSendDeletedRecordsToDatabase = True Then

                    For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(txnDeleted)

                    Next
                End If

            End If

        Catch ex As Exception
            ' A failure is recorded through NewError as well as the log, and the caller carries
            ' on.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")

        End Try


    End Sub


End Class
