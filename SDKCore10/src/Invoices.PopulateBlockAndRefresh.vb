' Copies QuickBooks invoice transactions into the database, either as a full populate fetched in
' iterator blocks or as a single refresh of recently modified invoices. PopulateBlock starts an
' iterator query, walks each response into Invoice objects, sends them to the database and
' continues with gIteratorID until the running count reaches the reported total. RefreshFromQB
' sends one refresh request and, on status 0, also records customers and invoices for later
' sales-order recalculation. Both can first call HandlesDeletedTxnFromQB, which compares the
' deleted-transaction list from QuickBooks with the txndeleted table and removes or records
' deleted invoices. All three rely on shared globals such as gCancel, gRetCount, gStatusCode,
' gTxnLineItemIDKEY and dataReaderObject, and report progress through StatusEvent and CancelEvent.
Imports System.Data.SqlClient
Imports Enumerations
Imports SDKDB10

Partial Public Class Invoices

    ''' <summary>
    ''' Returns True only after every block has been sent. Cancellation, a failed database
    ''' connection or any exception returns False. Exceptions are logged and recorded through
    ''' NewError, and blocks already sent stay in the database.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try

            ' Counters restart at zero so mRecordCount counts only the records fetched in this
            ' run.
            gRecordSent = 0
            mRecordCount = 0
            invoiceList = New List(Of Invoice)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked after each slow step; a cancel raises CancelEvent and stops
            ' before any further work.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If

            ' True with an empty iterator ID starts a new query; the loop below passes False and
            ' gIteratorID to continue the same iterator.
            If gTask.Operation = TaskOperation.Refresh Then
                GetRecordAndDataStartRefresh(TableNameQB, qbTableName.Invoice, True, "")
            Else
                GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, True, "")
            End If
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkInvoiceQueryRs(invoiceList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Tables are prepared only in "del" mode when gTableHasRecords is False. With
            ' gCreateTablesFromScratch the invoice table and its two line tables are created;
            ' otherwise their existing rows are deleted.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("invoicelineret", True)
                DeleteRecordFromDB("invoicelinegroupret", True)
            End If

            ' The connection is opened after table preparation and before sending. A failure is
            ' logged and handled like a cancel.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Collects every line's ItemRef_ListID into the shared gTxnLineItemIDKEY list; the
            ' Contains check keeps each ID only once across blocks and tables.
            For Each invoiceItem In invoiceList
                For Each lineRet In invoiceItem.invoiceLineRetList
                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                    End If
                Next
            Next

            SendResponseToDatabase(invoiceList)

            ' The total is the count in this first response plus the iterator's remaining count:
            ' 100 returned and 250 remaining gives 350, so the loop runs until mRecordCount
            ' reaches 350. A non-numeric count makes Integer.Parse throw into the Catch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            'Loop until all records are received
            While mRecordCount < gtotalRecord

                ' A new list for each block keeps invoices from earlier blocks from being sent
                ' again.
                invoiceList = New List(Of Invoice)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gTask.Operation = TaskOperation.Refresh Then
                    GetRecordAndDataStartRefresh(TableNameQB, qbTableName.Invoice, False, gIteratorID)
                Else
                    GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, False, gIteratorID)
                End If
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' A block with no records ends the loop even if mRecordCount is still below
                ' gtotalRecord, so a remaining count that never drains cannot loop forever.
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                mRecordCount += Integer.Parse(gRetCount)
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                For Each invoiceItem In invoiceList
                    For Each lineRet In invoiceItem.invoiceLineRetList
                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                SendResponseToDatabase(invoiceList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Invoice  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fetches modified invoices with one request and no iterator. Returns True only when the
    ''' status code is 0 and the records were sent; every other path returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing Invoice Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Invoice Table.")

            gRecordSent = 0
            invoiceList = New List(Of Invoice)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Invoice)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' An empty gResponse means the request produced nothing to parse, and gStatusMessage
            ' holds the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "Invoice: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Fills gStatusCode and gStatusMessage from the response; the branches below depend on
            ' them.
            GetAttributes(TableNameQB)

            If gStatusCode = -1 Then
                glog.LogEntry(gError, "Invoice: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkInvoiceQueryRs(invoiceList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The whole refresh arrives in one response, so the total is simply the number of
                ' walked invoices.
                gtotalRecord = invoiceList.Count
                gRecordSent = 0

                'the link tables between Customer and salesorder is Invoice, creditMemo, SalestReceipt and Estimate
                For Each invoiceItem In invoiceList
                    For Each lineRet In invoiceItem.invoiceLineRetList
                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next

                    'To update the db for SO
                    'Store CustomerRef_ListID in the gCustomerLinkedToInvoice to be used
                    'to recalculate UnInvoiceAmount for only customer linked to SalesItemLineDetail
                    'Note: the query only pull records that modified within specific date range
                    If gCustomerLinkedToInvoice.Contains(invoiceItem.CustomerRef_ListID) = False Then
                        gCustomerLinkedToInvoice.Add(invoiceItem.CustomerRef_ListID)
                    End If

                    ' Every refreshed invoice is appended without a duplicate check, unlike the
                    ' customer list above.
                    gInvoiceListLinkedToSalesOrder.Add(invoiceItem)

                Next

                ' Line rows already stored in invoicelineret for each refreshed TxnID are read
                ' into one scratch Invoice. Item IDs from the stored versions of these lines
                ' therefore join gTxnLineItemIDKEY as well. The shared reader is closed after each
                ' TxnID before it is reused.
                Dim ivc As New Invoice
                For Each inv In invoiceList
                    dataReaderObject = GetDataRecordsByTableChildName("invoicelineret", inv.TxnID)
                    While dataReaderObject.Read
                        Dim lineRet As New InvoiceLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        ivc.invoiceLineRetList.Add(lineRet)
                    End While

                    dataReaderObject.Close()
                Next

                For Each lineRet In ivc.invoiceLineRetList
                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                    End If
                Next

                ' Sent only after gTxnLineItemIDKEY holds item IDs from both the new and the
                ' stored lines.
                SendResponseToDatabase(invoiceList)
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Invoice table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False

            ElseIf gStatusMessage = "Invoice table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)

            Else
                glog.LogEntry(gError, "Error Refreshing Invoice table. " & gStatusMessage, gMyName, False)
            End If

            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Invoice table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try

    End Function


#Region "Handles Deleted Txn From QB"
    ''' <summary>
    ''' Errors are logged and recorded but not rethrown, so PopulateBlock and RefreshFromQB continue
    ''' after a failure here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try

            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Invoice)

            GetAttributesTxnDeleted()
            ' Only a status code of 0 is processed; any other status skips all deletion handling
            ' without logging.
            If gStatusCode = "0" Then

                ' Fills gTxnDeletedRetList with the deleted transactions reported by QuickBooks.
                WalkTxnDeletedRetQueryRs()

                Dim txnDeletedDBlist As New List(Of TxnDeletedRet)

                ' Loads every stored txndeleted row so that deletions already recorded can be
                ' recognised.
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    Dim txnDBDeleted As New TxnDeletedRet

                    txnDBDeleted.SetDataFromDB(dataReaderObject)

                    txnDeletedDBlist.Add(txnDBDeleted)
                End While
                dataReaderObject.Close()

                Dim txnDeletedUpdateList As New List(Of String)

                '"To make the QB table and DB table synch, we need to delete the record that seats in db table but not in the QB table "
                For Each QBtxnDeletedRet In gTxnDeletedRetList
                    Dim alreadyInDB As Boolean = False
                    For Each DBtxnDeletedRet In txnDeletedDBlist

                        If QBtxnDeletedRet.TxnID = DBtxnDeletedRet.TxnID Then
                            alreadyInDB = True
                            Exit For
                        End If


                    Next
                    'Record this txnID if does not already in txn delete list
                    If Not alreadyInDB Then
                        txnDeletedUpdateList.Add(QBtxnDeletedRet.TxnID)
                    End If
                Next
                ' For the newly deleted transactions, line rows still in invoicelineret are read
                ' so their item IDs reach gTxnLineItemIDKEY before those rows are deleted below.
                ' This local list hides the class-level invoiceList.
                Dim invoiceList As New List(Of Invoice)

                For Each txnID In txnDeletedUpdateList
                    Dim invoiceItem As New Invoice

                    dataReaderObject = GetDataRecordsByTableChildName("invoicelineret", txnID)

                    While dataReaderObject.Read
                        Dim lineRet As New InvoiceLineRet

                        lineRet.SetDataFromDB(dataReaderObject)

                        invoiceItem.invoiceLineRetList.Add(lineRet)
                    End While
                    dataReaderObject.Close()

                    invoiceList.Add(invoiceItem)

                Next

                For Each invoiceItem In invoiceList
                    For Each lineRet In invoiceItem.invoiceLineRetList
                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                ' Deletion covers every entry in gTxnDeletedRetList, not only the new ones. Child
                ' rows in linkedtxnret and the two line tables are removed before the invoice and
                ' transaction rows for the same TxnID.
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim FirstTime = True
                    For Each txnDeleted In gTxnDeletedRetList
                        'TxnID will be a match condition for Invoice due to Sales Order T has TxnID
                        DeleteChildRecordFromDB("linkedtxnret", txnDeleted.TxnID)
                        DeleteChildRecordFromDB("invoicelineret", txnDeleted.TxnID)
                        DeleteChildRecordFromDB("invoicelinegroupret", txnDeleted.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, txnDeleted.TxnID, FirstTime)
                        DeleteTxnRecordFromDB("transaction", txnDeleted.TxnID, FirstTime)

                        glog.LogEntry(gInfo, txnDeleted.PrintData, "TxnDeleted", False)
                    Next
                End If

                ' Sends every reported deletion to the database, including those already present
                ' in txndeleted.
                If gSendDeletedRecordsToDatabase Then
                    For Each txnDeleted In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(txnDeleted)
                    Next
                End If

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Invoice table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub
#End Region

End Class
