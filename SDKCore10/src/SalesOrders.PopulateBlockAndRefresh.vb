' Loads QuickBooks sales orders into the database, either in full as iterator pages
' (PopulateBlock) or as changes only (RefreshFromQB), after first reconciling transactions
' QuickBooks reports as deleted (HandlesDeletedTxnFromQB). The methods share module globals: query
' calls fill gResponse, gStatusCode, gStatusMessage, gRetCount, gIteratorRemainingCount and
' gIteratorID, and gTxnLineItemIDKEY gathers the distinct ItemRef_ListID values of every line
' touched. Each stage runs in the same order: query QuickBooks, parse the response into
' salesOrderList with WalkSalesOrderQueryRs, then SendResponseToDatabase. Between stages gCancel
' is checked, and when it is set CancelEvent is raised and the method stops.
Imports Enumerations
Imports System.Data.SqlClient
Imports SDKCore10.Module_SDKCore

Partial Public Class SalesOrders

    ''' <summary>
    ''' Raised with a progress message before each stage, so listeners can show where the load is.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    ''' <summary>
    ''' Raised when gCancel is found set, or when PopulateBlock cannot open the database connection.
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler

#Region "Populate_SalesOrder_Table"
    ' Populate from Quickbooks

    Private Function PopulateBlock() As Boolean

        Try
            ' Counters are reset so that the paging loop below starts counting from zero on every
            ' call.
            gRecordSent = 0
            mRecordCount = 0

            salesOrderList = New List(Of SalesOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Exit Function in a Boolean function returns the default False, so a cancelled load
            ' reports failure to the caller.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Deletions are handled before the first page is fetched, so each time it runs, the
            ' function queries for deleted transactions before it fetches any sales orders;
            ' RefreshFromQB does this only when gHandlesDeletedTxnFromQB is set.
            HandlesDeletedTxnFromQB()

            ' Both branches fetch the first page, passing True and an empty iterator ID; only the
            ' Refresh task operation uses the refresh variant of the start call.
            If gTask.Operation = TaskOperation.Refresh Then
                GetRecordAndDataStartRefresh(TableNameQB, qbTableName.SalesOrder, True, "")
            Else
                GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, True, "")
            End If


            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Parses the response held in the globals into salesOrderList; nothing reaches the
            ' database until SendResponseToDatabase runs.
            WalkSalesOrderQueryRs(salesOrderList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            'Need to delete salesorder, salesorderlineret, salesorderlinegroupret.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                ' In "del" mode, and only while the table has no records, the header table and its
                ' two child tables are recreated when gCreateTablesFromScratch is set, or emptied
                ' in the ElseIf branch otherwise. If the table already has records, neither branch
                ' runs and no table is cleared.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesorderlineret", True)
                DeleteRecordFromDB("salesorderlinegroupret", True)
            End If

            ' Without a connection the load is abandoned: the error is logged, CancelEvent is
            ' raised and the function returns False.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Exit Function
            End If


            'Create Key for itemid'
            For Each row In salesOrderList
                ' The Contains check keeps the key list free of duplicates: two lines that
                ' reference the same item add one entry.
                For Each solr In row.salesOrderLineRetList
                    If Not gTxnLineItemIDKEY.Contains(solr.ItemRef_ListID) Then
                        gTxnLineItemIDKEY.Add(solr.ItemRef_ListID)
                    End If
                Next
            Next

            SendResponseToDatabase(salesOrderList)

            ' Total is this batch plus what the iterator still holds. For example, 500 returned
            ' with 1200 remaining gives 1700, and the loop runs until mRecordCount reaches 1700
            ' or a page comes back empty. An empty or non-numeric count makes Integer.Parse
            ' throw, and the Catch returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount counts the records actually retrieved, while gtotalRecord stays fixed
            ' at the total worked out from the first page.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord
                salesOrderList = New List(Of SalesOrder)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' Passing gIteratorID continues the same QuickBooks iterator and fetches the next
                ' page, instead of starting a new query.
                GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, Nothing, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' The count is added before the zero test, so an empty page ends the loop even
                ' though mRecordCount is still below gtotalRecord; without that exit the loop
                ' would keep requesting pages.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                For Each row In salesOrderList
                    For Each solr In row.salesOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(solr.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(solr.ItemRef_ListID)
                        End If
                    Next
                Next


                SendResponseToDatabase(salesOrderList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            ' True is returned only after every page has been sent; any exception in the paging
            ' goes to the Catch and returns False.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block SalesOrder  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

#Region "Refresh_SalesOrder_Table_From_QB"
    ''' <summary>
    ''' Sends one refresh request, and on status "0" parses and sends the changed orders and returns
    ''' True. Cancellation, an empty response, an error status, the no-match messages and exceptions
    ''' all return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' Refresh from quickbook and update any matching record in database
        Try
            glog.LogEntry(gInfo, "Refreshing SalesOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing SalesOrder Table.")

            gRecordSent = 0
            salesOrderList = New List(Of SalesOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Unlike PopulateBlock, deletion handling here depends on the gHandlesDeletedTxnFromQB
            ' flag.
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()

            ' This function collects and set them in global variables
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesOrder)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Validate no error from quickbooks
            If gResponse = "" Then
                ' An empty gResponse means no usable reply came back, and gStatusMessage carries
                ' the reason.
                glog.LogEntry(gError, "SalesOrder: " + gStatusMessage, gMyName, False)
                Return False
            End If

            ' Get attributes of RS node
            ' If the record is a Refresh operation then the Attributes returned come from the TxnDeleted Query Request.
            ' That request does not ask for attributes.
            GetAttributes(TableNameQB)

            ' Validate no error from quickbooks
            If gStatusCode = -1 Then
                glog.LogEntry(gError, "SalesOrder: " + gStatusMessage, gMyName, False)
                Return False
            End If
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                ' The following function parse the response from quickbook into SalesOrder object(s)
                WalkSalesOrderQueryRs(salesOrderList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' The total here is the number of parsed orders, because a refresh has no iterator
                ' pages.
                gtotalRecord = salesOrderList.Count
                gRecordSent = 0

                For Each row In salesOrderList
                    For Each solr In row.salesOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(solr.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(solr.ItemRef_ListID)
                        End If
                    Next
                Next

                ' temp gathers the lines already stored for each refreshed order, so their item
                ' keys are added too. For example, if a line's item changed from A to B in
                ' QuickBooks, B comes from the parsed response and A from the database.
                Dim temp As New SalesOrder
                For Each row In salesOrderList
                    ' The child table name is built by appending "lineret" to TableNameDB, and
                    ' rows are matched on the order's TxnID.
                    dataReaderObject = GetDataRecordsByTableChildName(TableNameDB + "lineret", row.TxnID)
                    While dataReaderObject.Read
                        Dim lineRet As New SalesOrderLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        temp.salesOrderLineRetList.Add(lineRet)
                    End While
                    ' The reader is closed on each pass because dataReaderObject is reassigned by
                    ' the next query.
                    dataReaderObject.Close()
                Next
                For Each row In temp.salesOrderLineRetList
                    If Not gTxnLineItemIDKEY.Contains(row.ItemRef_ListID) Then
                        gTxnLineItemIDKEY.Add(row.ItemRef_ListID)
                    End If
                Next

                SendResponseToDatabase(salesOrderList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesOrder table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "SalesOrder table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing SalesOrder table. " + gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesOrder table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try

    End Function
#End Region

#Region "Delete_HandlesDeletedTxnFromQB"
    ''' <summary>
    ''' Asks QuickBooks for deleted sales orders, adds the item keys of those not yet in the
    ''' txndeleted table, then, depending on flags, deletes their rows and sends the deletion
    ''' records. Every failure is logged here and never rethrown, so the calling load continues.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Dim gTxnDeletedRetDBList As New List(Of TxnDeletedRet)
        Dim t As TxnDeletedRet

        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.SalesOrder)
            ' A QuickBooks error is turned into an exception so that the Catch logs it and records
            ' it with NewError.
            If gResponseQBError <> "" Then Throw New Exception(gResponseQBError)

            GetAttributesTxnDeleted()

            If gResponse = "" Then
                glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesOrder: " + gStatusMessage, gMyName, False)
                Exit Sub
            End If
            If gStatusCode = -1 Then
                glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesOrder: " + gStatusMessage, gMyName, False)
                Exit Sub
            End If
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                ' Loads the deletions already recorded in the database so that they can be told
                ' apart from new ones.
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    t = New TxnDeletedRet
                    t.SetDataFromDB(dataReaderObject)
                    gTxnDeletedRetDBList.Add(t)
                End While
                dataReaderObject.Close()

                ' tempList keeps only the TxnIDs that the database has not recorded yet. For
                ' example, if QuickBooks reports A, B and C and txndeleted holds B, the list
                ' becomes A and C.
                Dim tempList As New List(Of String)
                For Each row In gTxnDeletedRetList
                    Dim found = False
                    For Each rowc In gTxnDeletedRetDBList
                        If row.TxnID = rowc.TxnID Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        tempList.Add(row.TxnID)
                    End If
                Next

                Dim deletedOrderList As New List(Of SalesOrder)

                For Each row In tempList
                    Dim order As New SalesOrder
                    ' The lines of each newly deleted order are read before any rows are removed
                    ' below, so that their item keys are still captured. The SalesOrder built here
                    ' carries only its lines.
                    dataReaderObject = GetDataRecordsByTableChildName(TableNameDB + "lineret", row)
                    While dataReaderObject.Read
                        Dim lineRet As New SalesOrderLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        order.salesOrderLineRetList.Add(lineRet)
                    End While
                    dataReaderObject.Close()
                    deletedOrderList.Add(order)
                Next

                For Each row In deletedOrderList
                    For Each solr In row.salesOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(solr.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(solr.ItemRef_ListID)
                        End If
                    Next
                Next

                ' The deletion loop walks all of gTxnDeletedRetList, including transactions
                ' already recorded in txndeleted, not just tempList.
                If gDeleteDeletedRecordsFromDatabase Then

                    ' DropDB starts True and is passed to each DeleteTxnRecordFromDB call; the
                    ' PrintData log entry is written only while it is True.
                    Dim DropDB As Boolean = True
                    ' Delete the record(s) from the database
                    For Each row In gTxnDeletedRetList
                        ' The child rows (linked transactions, lines, line groups) are deleted
                        ' before the header and transaction rows for the same TxnID.
                        DeleteChildRecordFromDB("linkedtxnret", row.TxnID)
                        DeleteChildRecordFromDB(TableNameDB + "lineret", row.TxnID)
                        DeleteChildRecordFromDB(TableNameDB + "linegroupret", row.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, row.TxnID, DropDB)
                        DeleteTxnRecordFromDB("transaction", row.TxnID, DropDB)
                        If DropDB Then glog.LogEntry(gInfo, CStr(row.PrintData), "TxnDeleted", False)
                    Next

                End If

                If gSendDeletedRecordsToDatabase Then

                    ' send the deleted records to the database
                    For Each row In gTxnDeletedRetList
                        ' Each deleted transaction reported by QuickBooks is sent, not only the
                        ' new ones in tempList.
                        SendTxnDeletedRecordsToDatabase(row)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesOrder table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub
#End Region

End Class
