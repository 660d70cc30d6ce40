' Moves sales receipts between QuickBooks and the database in three ways: a full paged populate,
' an incremental refresh that can also process deleted transactions, and an update pass that
' dispatches database rows marked add, update, delete or refresh. All three share globals such as
' gCancel, gStatusCode, gStatusMessage, gRetCount and gTxnLineItemIDKEY. The code reads
' gStatusCode only after GetAttributes or GetAttributesTxnDeleted has run. Cancellation is polled
' after each status event and ends the work with CancelEvent and False. Each method catches
' exceptions, logs them, records them through NewError and returns False instead of rethrowing.
#Region " Imports "
Imports Enumerations
#End Region

Partial Public Class SalesReceipts

#Region "Constructor - Destructor"


#End Region

#Region "Public Methods"

#Region "Populate Methods"

    ''' <summary>
    ''' Pulls every sales receipt from QuickBooks page by page and writes each page to the database.
    ''' It returns True only when the loop finishes without a cancel or an exception. The first
    ''' request passes True and an empty ID, and each later one passes False and gIteratorID, so the
    ''' first page must be fetched before the loop.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try

            ' mRecordCount is the running received total compared against gtotalRecord below, so
            ' it must start at zero on each run.
            gRecordSent = 0
            mRecordCount = 0
            salesReceiptList = New List(Of SalesReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If


            WalkSalesReceiptQueryRs(salesReceiptList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Tables are prepared only in delete mode on a table without records. With
            ' gCreateTablesFromScratch set, the header table and both line tables are rebuilt;
            ' otherwise their rows are cleared. In any other mode the three tables are left as
            ' they are.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesreceiptlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then

                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesreceiptlineret", True)
                DeleteRecordFromDB("salesreceiptlinegroupret", True)

            End If

            ' The connection is opened only after table preparation. If it fails, the first page
            ' already fetched is not sent and the method cancels.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesReceipt Table. NO database connection.", gMyName, False)

                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(salesReceiptList)
            ' Example: a first page with gRetCount 500 and gIteratorRemainingCount 1200 gives
            ' gtotalRecord 1700 and mRecordCount 500. Further pages of 500, 500 and 200 bring the
            ' count to 1700 and the loop ends. A non-numeric count makes Integer.Parse throw, and
            ' the outer Catch turns that into False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' The loop stops when the received count reaches the total, or when a page comes back
            ' empty. Each pass must add its returned count to mRecordCount.
            While (mRecordCount < gtotalRecord)

                salesReceiptList = New List(Of SalesReceipt)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then

                    RaiseEvent CancelEvent()
                    Return False
                End If


                GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then

                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' The count is added before the zero check. A zero page adds nothing and exits
                ' before an empty list is walked or sent.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                WalkSalesReceiptQueryRs(salesReceiptList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                SendResponseToDatabase(salesReceiptList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block SalesReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try

    End Function

#End Region

#Region "RefreshQB Methods"

    ''' <summary>
    ''' Fetches receipts through SendRequestToQB_RefreshOperation and writes them to the database,
    ''' returning True only when the status code is 0. When gHandlesDeletedTxnFromQB is set, deleted
    ''' transactions are handled first, so their line item IDs are in gTxnLineItemIDKEY before this
    ''' refresh adds more.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing SalesReceipt Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing SalesReceipt Table.")

            gRecordSent = 0
            salesReceiptList = New List(Of SalesReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If

            If gHandlesDeletedTxnFromQB = True Then

                HandlesDeletedTxnFromQB()

            End If

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesReceipt)
            RaiseEvent StatusEvent("QuickBooks Queried")


            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If


            ' An empty response leaves nothing to read, so gStatusMessage is logged and
            ' GetAttributes is skipped.
            If gResponse = "" Then
                glog.LogEntry(gError, "SalesReceipt: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then

                glog.LogEntry(gError, "SalesReceipt: " & gStatusMessage, gMyName, False)
                Return False

            ElseIf gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)
                WalkSalesReceiptQueryRs(salesReceiptList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then

                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Here gtotalRecord is the count of this single response, because refresh makes
                ' one request and does not page.
                gtotalRecord = salesReceiptList.Count
                gRecordSent = 0

                ' Item ListIDs from every incoming line are gathered into gTxnLineItemIDKEY.
                ' Contains keeps each ID only once, so a second line for the same item adds
                ' nothing.
                For Each receiptItem As SalesReceipt In salesReceiptList

                    For Each lineRet As SalesReceiptLineRet In receiptItem.salesReceiptLineRetList

                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                ' For each incoming TxnID, the stored line rows are read before
                ' SendResponseToDatabase runs and are piled into one scratch receipt. The ID set
                ' then covers the lines as held in the database as well as the incoming ones. A
                ' TxnID with no stored lines adds nothing.
                Dim receipt As New SalesReceipt
                For Each salesReceiptTxnID As SalesReceipt In salesReceiptList

                    dataReaderObject = GetDataRecordsByTableChildName("salesreceiptlineret", salesReceiptTxnID.TxnID)
                    Do While dataReaderObject.Read()


                        Dim lineRet As New SalesReceiptLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        receipt.salesReceiptLineRetList.Add(lineRet)

                    Loop
                    dataReaderObject.Close()

                Next

                For Each lineRet As SalesReceiptLineRet In receipt.salesReceiptLineRetList

                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                    End If
                Next

                SendResponseToDatabase(salesReceiptList)

                Return True

            End If


            ' Any status code other than -1 or 0 reaches here. The two no-match messages are
            ' logged as information and every other message as an error, but all of them return
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesReceipt table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False

            ElseIf gStatusMessage = "SalesReceipt table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing SalesReceipt table. " & gStatusMessage, gMyName, False)
                Return False
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted sales receipt transactions. When the status code is 0, it
    ''' records the item IDs of deletions not yet seen, then optionally removes the deleted rows and
    ''' stores the deletion records. Errors are logged and not rethrown, so RefreshFromQB goes on
    ''' after a failure here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try

            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.SalesReceipt)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then

                WalkTxnDeletedRetQueryRs()

                Dim txnDeletedRetListDB As New List(Of TxnDeletedRet)

                ' The txndeleted table holds deletions already recorded. It is loaded in full so
                ' its TxnIDs can be compared.
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                Do While dataReaderObject.Read()

                    Dim deletedRet As New TxnDeletedRet
                    deletedRet.SetDataFromDB(dataReaderObject)
                    txnDeletedRetListDB.Add(deletedRet)

                Loop

                dataReaderObject.Close()

                Dim txnDeletedRetListQBNOTFOUNDInDB As New List(Of String)

                ' Each QuickBooks deletion is checked by a linear scan, and a TxnID absent from
                ' txndeleted counts as new. Example: QuickBooks lists A, B and C and the table
                ' holds B, so A and C are kept.
                For Each txnDeletedRetQB As TxnDeletedRet In gTxnDeletedRetList

                    Dim foundInDB As Boolean = False

                    For Each txnDeletedRetDB As TxnDeletedRet In txnDeletedRetListDB

                        If txnDeletedRetQB.TxnID = txnDeletedRetDB.TxnID Then
                            foundInDB = True
                            Exit For
                        End If

                    Next

                    If Not foundInDB Then
                        txnDeletedRetListQBNOTFOUNDInDB.Add(txnDeletedRetQB.TxnID)
                    End If

                Next

                Dim salesReceiptListQBNOTFOUNDInDB As New List(Of SalesReceipt)
                Dim receipt As SalesReceipt

                ' Each new deletion gets its own receipt filled from its stored line rows. A TxnID
                ' with no stored lines yields an empty receipt.
                For Each salesReceiptTxnID As String In txnDeletedRetListQBNOTFOUNDInDB

                    receipt = New SalesReceipt
                    dataReaderObject = GetDataRecordsByTableChildName("salesreceiptlineret", salesReceiptTxnID)
                    Do While dataReaderObject.Read()


                        Dim lineRet As New SalesReceiptLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        receipt.salesReceiptLineRetList.Add(lineRet)

                    Loop
                    dataReaderObject.Close()

                    salesReceiptListQBNOTFOUNDInDB.Add(receipt)

                Next


                ' These line reads and this ID collection run before the delete block below, which
                ' removes the same child rows.
                For Each receipt In salesReceiptListQBNOTFOUNDInDB

                    For Each lineRet As SalesReceiptLineRet In receipt.salesReceiptLineRetList

                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next


                If gDeleteDeletedRecordsFromDatabase = True Then

                    Dim isDeletedFromdbWithSuccess = True

                    ' Deletion covers every TxnID that QuickBooks returned, not only the new ones.
                    ' The child line tables go first, then the header table, then the transaction
                    ' table.
                    For Each deletedRet As TxnDeletedRet In gTxnDeletedRetList

                        'LineItems

                        DeleteChildRecordFromDB("salesreceiptlineret", deletedRet.TxnID)
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", deletedRet.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, deletedRet.TxnID, isDeletedFromdbWithSuccess)
                        DeleteTxnRecordFromDB("transaction", deletedRet.TxnID, isDeletedFromdbWithSuccess)

                        ' The flag is passed to both header deletes and checked after them. A log
                        ' entry is written only when it is True at this point.
                        If isDeletedFromdbWithSuccess = True Then

                            glog.LogEntry(gInfo, CStr(deletedRet.PrintData()), "TxnDeleted", False)

                        End If

                    Next

                End If


                ' This does not depend on the delete option, so deletion records can be stored
                ' whether or not the data was removed.
                If gSendDeletedRecordsToDatabase = True Then

                    For Each deletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(deletedRet)
                    Next

                End If


            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
            Return
        End Try
    End Sub

#End Region

#Region "UpdateQB Methods"

    ''' <summary>
    ''' Gathers the receipts flagged for refresh, update, add and delete from the database, attaches
    ''' their line rows, and dispatches each one by its Operation value. A failure on one receipt is
    ''' logged and the loop moves on. Only a cancel, or an exception outside the per-receipt block,
    ''' returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesReceipt table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesReceipt table.")
            gRecordSent = 0

            ' mResponseCount starts at 1 and goes up once per receipt, whether it succeeds or
            ' fails. It therefore matches the receipt's 1-based position in the list; for example,
            ' the third receipt gets 3 even if earlier ones threw. It is passed to AddRecords and
            ' ModRecords.
            Dim mResponseCount As Integer = 1

            ' The request and response XML lists start empty on each run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            salesReceiptListToUpd = New List(Of SalesReceipt)

            RaiseEvent StatusEvent("Querying database...")

            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If

            ' The four queries add rows in the order refresh, update, add, delete, and that is the
            ' order in which they are processed below. A Nothing reader skips its group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Dim receipt As SalesReceipt

                Do While dataReaderObject.Read()

                    receipt = New SalesReceipt
                    receipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(receipt)

                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)


            If dataReaderObject IsNot Nothing Then
                Dim receipt As SalesReceipt
                Do While dataReaderObject.Read()

                    receipt = New SalesReceipt
                    receipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(receipt)

                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)


            If dataReaderObject IsNot Nothing Then
                Dim receipt As SalesReceipt

                Do While dataReaderObject.Read()

                    receipt = New SalesReceipt
                    receipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(receipt)

                Loop
                dataReaderObject.Close()

            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Dim receipt As SalesReceipt

                Do While dataReaderObject.Read()

                    receipt = New SalesReceipt
                    receipt.SetDataFromDB(dataReaderObject)
                    salesReceiptListToUpd.Add(receipt)

                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then

                RaiseEvent CancelEvent()
                Return False
            End If

            For Each receipt As SalesReceipt In salesReceiptListToUpd

                ' Line rows are loaded for every receipt, whatever its operation.
                dataReaderObject = GetDataRecordsByTableChildName("salesreceiptlineret", receipt.TxnID)

                Dim lineRet As SalesReceiptLineRet

                Do While dataReaderObject.Read()

                    lineRet = New SalesReceiptLineRet
                    lineRet.SetDataFromDB(dataReaderObject)
                    receipt.salesReceiptLineRetList.Add(lineRet)

                Loop
                dataReaderObject.Close()
                If gCancel = True Then

                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next


            ' The counts come from the gTableList entry for gCurrentTableNameDB, not from
            ' TableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each receipt As SalesReceipt In salesReceiptListToUpd
                Try
                    ' gIDKEYUpdating is set before the dispatch so that NewError in the Catch
                    ' below can report which TxnID failed.
                    gIDKEYUpdating = receipt.TxnID
                    gUserData = receipt.UserData
                    ' Operation is matched as exact strings. A value outside the four names calls
                    ' nothing but still moves mResponseCount on.
                    If receipt.Operation = "delete" Then

                        DeleteRecords(receipt)

                    End If

                    If receipt.Operation = "add" Then


                        AddRecords(receipt, mResponseCount)

                    End If

                    If receipt.Operation = "update" Then


                        ModRecords(receipt, mResponseCount)

                    End If

                    If receipt.Operation = "refresh" Then


                        RefreshRecords(receipt)

                    End If

                    mResponseCount += 1

                Catch ex As Exception
                    mResponseCount += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesReceipt table. TxnID:" & receipt.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' Continue For skips the cancel check for this receipt, so a cancel is noticed
                    ' only after the next receipt that does not throw.
                    Continue For
                End Try

                If gCancel = True Then

                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            ' This is reached only when the loop ran through every receipt without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

#End Region

#Region "Public Properties"
#End Region

#Region "Events"
#End Region
End Class
