' Copies bill-payment credit card transactions between QuickBooks and a database, in both
' directions. PopulateBlock loads every record in iterator blocks. RefreshFromQB pulls only
' changed records, and can first purge deleted transactions through HandlesDeletedTxnFromQB.
' UpdateQB reads the rows marked for refresh, add or delete, loads their child rows and passes
' each row to a handler; RefreshRecords is the refresh handler. The methods share the
' billPaymentCreditCardList and dataReaderObject fields and the globals the request helpers leave
' behind (gResponse, gStatusCode, gStatusMessage, gRetCount, gIteratorID), so each method reads
' those globals right after the call that precedes it. Between steps, gCancel is checked; when it
' is set, CancelEvent is raised and the method returns False.
Imports System.Data.OleDb
Imports System.Xml
Imports Enumerations

Partial Public Class BillPaymentCreditCards

    ''' <summary>
    ''' Loads the whole table in blocks. The first block fixes the target total, and the loop then
    ''' keeps fetching until the running count reaches it. Example: the first block returns 100 and
    ''' reports 250 remaining, so the total is 350. The counts then run 100, 200, 300, 350 and the
    ''' loop stops.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Resets the counters so that a repeated populate does not add to the totals of an
            ' earlier run.
            gRecordSent = 0
            mRecordCount = 0
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True starts a new iterator with an empty iterator ID; each later block passes False
            ' and gIteratorID so it continues the same query.
            GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Do not filter by date when populating. ZERO parameter needs to be pass.
            WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, "", False)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' In "del" mode, an empty target table is either recreated from scratch or cleared row
            ' by row, depending on gCreateTablesFromScratch; otherwise rows are appended.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The connection is opened only after any table reset and before the first block is
            ' sent; if it fails, nothing is written.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating BillPaymentCreditCard Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(billPaymentCreditCardList)

            ' The total is the first block's count plus what the iterator still holds, and it is
            ' computed once here. A non-numeric count makes Integer.Parse throw, which the outer
            ' Catch handles.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass continues the same iterator and adds its block size to mRecordCount. The
            ' loop ends once the running count reaches the total fixed after the first block, or
            ' when a block comes back empty.
            Do While mRecordCount < gtotalRecord
                ' A new list for each block keeps records from the previous block from being sent
                ' again.
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the zero check. An empty block adds nothing and ends
                ' the loop, so the loop still ends when the remaining count overstates the records
                ' that actually arrive.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If

                'Do not filter by date when populating. ZERO parameter needs to be pass.
                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, "", False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(billPaymentCreditCardList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop

            ' True means every block was sent without a cancel or an exception.
            Return True
        Catch ex As Exception
            ' Any exception from a request, a parse or a database write ends the populate here
            ' with False; blocks already sent stay in the database.
            glog.LogEntry(gError, "Error Populating Block BillPaymentCreditCard  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a single request for changed records with no iterator loop, so all changes arrive in
    ''' one response. Returns True only when the status code is "0" and the records have been sent.
    ''' The two no-match messages are logged as information but still return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing BillPaymentCreditCard Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing BillPaymentCreditCard Table.")

            gRecordSent = 0
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted transactions are handled before the changes query, so the table is purged
            ' before the changed records are written.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If

            'For an Auto Refresh the ID should be zero since its going to look for any records that have changed.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.BillPaymentCreditCard)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means the request itself failed, and gStatusMessage holds the
            ' reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "BillPaymentCreditCard: " + gStatusMessage, gMyName, False)
                Return False
            End If

            ' The status checks below read gStatusCode and gStatusMessage as they stand after this
            ' call.
            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "BillPaymentCreditCard: " + gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                'Gets the value of the Iterator from the response xml.
                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, "", False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Because the whole set arrives in one response, the list count serves as the
                ' total for progress reporting.
                gtotalRecord = billPaymentCreditCardList.Count
                gRecordSent = 0

                SendResponseToDatabase(billPaymentCreditCardList)

                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "BillPaymentCreditCard table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "BillPaymentCreditCard table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing BillPaymentCreditCard table. " + gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BillPaymentCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each transaction QuickBooks reports as deleted, the child rows are loaded first so that
    ''' their keys are known. Grandchild rows are then deleted, then child rows, then the parent row
    ''' in this table and in "transaction". Exceptions are logged and not rethrown, so RefreshFromQB
    ''' goes on with its query.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.BillPaymentCreditCard)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim aResult As Boolean = True
                    For Each tempTxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        Dim tempBillPaymentCreditCard As New BillPaymentCreditCard
                        ' Only TxnID is set, because it is the only key the lookups and deletes
                        ' below use.
                        tempBillPaymentCreditCard.TxnID = tempTxnDeleted.TxnID

                        'Load the children.
                        dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", tempBillPaymentCreditCard.TxnID)

                        Dim appliedToTxnRetFromDB As AppliedToTxnRet

                        Do While dataReaderObject.Read
                            appliedToTxnRetFromDB = New AppliedToTxnRet
                            appliedToTxnRetFromDB.SetDataFromDB(dataReaderObject)
                            tempBillPaymentCreditCard.appliedToTxnRetList.Add(appliedToTxnRetFromDB)
                        Loop
                        ' dataReaderObject is a shared field, so each reader is closed before the
                        ' next query reuses it.
                        dataReaderObject.Close()

                        'Check if child has children.
                        For Each tempappliedToTxnRet As AppliedToTxnRet In tempBillPaymentCreditCard.appliedToTxnRetList

                            'Load the 2nd level children.
                            dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", tempappliedToTxnRet.TxnID)

                            Dim linkedTxnFromDB As LinkedTxn
                            Do While dataReaderObject.Read
                                linkedTxnFromDB = New LinkedTxn
                                linkedTxnFromDB.SetDataFromDB(dataReaderObject)
                                tempappliedToTxnRet.linkedTxnList.Add(linkedTxnFromDB)
                            Loop
                            dataReaderObject.Close()
                        Next

                        'Delete children of children first
                        For Each tempappliedToTxnRet As AppliedToTxnRet In tempBillPaymentCreditCard.appliedToTxnRetList
                            ' Linked transaction rows are keyed by the applied-to TxnIDs, which
                            ' were read from rows deleted in the next step; that is why they go
                            ' first.
                            DeleteChildRecordFromDB("linkedtxnret", tempappliedToTxnRet.TxnID)
                        Next

                        'Delete children
                        DeleteChildRecordFromDB("appliedtotxnret", tempBillPaymentCreditCard.TxnID)

                        ' The parent is removed both from this table and from the shared
                        ' "transaction" table.
                        DeleteTxnRecordFromDB(TableNameDB, tempTxnDeleted.TxnID, aResult)
                        DeleteTxnRecordFromDB("transaction", tempTxnDeleted.TxnID, aResult)

                        If aResult = True Then
                            ' The deleted transaction is logged only when aResult is True after
                            ' the two deletes.
                            glog.LogEntry(gInfo, tempTxnDeleted.PrintData(), "TxnDeleted", False)
                        End If
                    Next
                End If

                ' Whether or not deletion ran, the deleted-transaction list can also be written to
                ' the database as records.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each tempTxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(tempTxnDeleted)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB BillPaymentCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    'Deletes, Adds and Modifies
    Public Function UpdateQB() As Boolean
        ' Refresh rows are read first, then add rows, then delete rows, all into one list. The
        ' processing loop follows that order, so refreshes run before adds and adds before
        ' deletes.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BillPaymentCreditCard table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. BillPaymentCreditCard table.")

            gRecordSent = 0
            ' tempCounter is the 1-based position passed to AddRecords. It is increased in the
            ' Catch as well, so it stays aligned with the list position even after a failure.
            Dim tempCounter As Integer = 1

            ' The request and response XML lists are restarted for each update run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            billPaymentCreditCardListToUpd = New List(Of BillPaymentCreditCard)
            Dim tempbillPaymentCreditCard As BillPaymentCreditCard

            'Get the records to be modified.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            'DataReaderObject will be nothing if DB connection has an error.
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    tempbillPaymentCreditCard = New BillPaymentCreditCard
                    tempbillPaymentCreditCard.SetDataFromDB(dataReaderObject)
                    billPaymentCreditCardListToUpd.Add(tempbillPaymentCreditCard)
                Loop
                dataReaderObject.Close()
            End If

            'Get the records to be added.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' As with the refresh query, a Nothing reader means no add rows are read.
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    tempbillPaymentCreditCard = New BillPaymentCreditCard
                    tempbillPaymentCreditCard.SetDataFromDB(dataReaderObject)
                    billPaymentCreditCardListToUpd.Add(tempbillPaymentCreditCard)
                Loop
                dataReaderObject.Close()
            End If

            'Get the records to be deleted.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    tempbillPaymentCreditCard = New BillPaymentCreditCard
                    tempbillPaymentCreditCard.SetDataFromDB(dataReaderObject)
                    billPaymentCreditCardListToUpd.Add(tempbillPaymentCreditCard)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get all the children.
            For Each tempbillPaymentCreditCard In billPaymentCreditCardListToUpd
                ' Child rows for each parent are found by the parent's TxnID.
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", tempbillPaymentCreditCard.TxnID)
                Dim tempappliedToTxnRet As AppliedToTxnRet
                Do While dataReaderObject.Read
                    tempappliedToTxnRet = New AppliedToTxnRet
                    tempappliedToTxnRet.SetDataFromDB(dataReaderObject)
                    tempbillPaymentCreditCard.appliedToTxnRetList.Add(tempappliedToTxnRet)
                Loop
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Get all the children of the children.
            For Each tempbillPaymentCreditCard In billPaymentCreditCardListToUpd
                For Each tempappliedToTxnRet As AppliedToTxnRet In tempbillPaymentCreditCard.appliedToTxnRetList
                    ' The second level loaded here is set-credit rows, keyed by each applied-to
                    ' row's TxnID.
                    dataReaderObject = GetDataRecordsByTableChildName("setcredit", tempappliedToTxnRet.TxnID)
                    Dim tempsetCredit As SetCredit
                    Do While dataReaderObject.Read
                        tempsetCredit = New SetCredit
                        tempsetCredit.SetDataFromDB(dataReaderObject)
                        tempappliedToTxnRet.setCreditList.Add(tempsetCredit)
                    Loop
                    dataReaderObject.Close()

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                Next

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The delete, insert and refresh counts come from the table entry for
            ' gCurrentTableNameDB, and they are read once before any record is sent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each tempbillPaymentCreditCard In billPaymentCreditCardListToUpd
                Try
                    ' The handlers read the key and UserData from these globals; RefreshRecords,
                    ' for example, queries by gIDKEYUpdating and stamps gUserData.
                    gIDKEYUpdating = tempbillPaymentCreditCard.TxnID
                    gUserData = tempbillPaymentCreditCard.UserData

                    ' Operation is compared against exact lowercase values. A row with any other
                    ' value is skipped, but the counter still advances.
                    If tempbillPaymentCreditCard.Operation = "delete" Then
                        DeleteRecords(tempbillPaymentCreditCard)
                    End If

                    If tempbillPaymentCreditCard.Operation = "add" Then
                        AddRecords(tempbillPaymentCreditCard, tempCounter)
                    End If

                    If tempbillPaymentCreditCard.Operation = "refresh" Then
                        RefreshRecords(tempbillPaymentCreditCard)
                    End If

                    tempCounter = tempCounter + 1
                Catch ex As Exception
                    tempCounter = tempCounter + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCreditCard table. TxnID:" + tempbillPaymentCreditCard.TxnID + ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' A failure on one record is logged against its TxnID and the loop moves on to
                    ' the next record, skipping the cancel check for that record.
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The trace is saved only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCreditCard table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-queries one transaction by gIDKEYUpdating, writes the result back to the database and
    ''' sets that row's operation field by TxnID. Failures are logged and recorded with NewError
    ''' rather than thrown to UpdateQB.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempBillPaymentCreditCard As BillPaymentCreditCard)
        Try

            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_TxnID(TableNameQB, qbTableName.BillPaymentCreditCard, gIDKEYUpdating)

            GetAttributes(TableNameQB)

            ' The record is written back only when the status is not "Error" and a response
            ' exists.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                'Load the collection with the response XML.
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, gResponse, False)

                'Update the Operation property of the BillPaymentCreditCard table with the UserData value.
                'The UserData field in QuickBooks is used when you want to update a record so you can identified what record to update after managing
                'it inside a List. List.Find can be used if the record is the only record being updated. List.Find gets on
                'the first occurrence only.
                billPaymentCreditCardList.First().UserData = gUserData

                SendResponseToDatabase(billPaymentCreditCardList)
                ' gOperationResult is set after the record has been sent to the database.
                gOperationResult = "Refreshed"

                SetOperationFieldTxnID(TableNameDB, billPaymentCreditCardList.First().TxnID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match result gets an extra warning, and the error entry is still written
                ' after it.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "BillPaymentCreditCard is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database BillPaymentCreditCard Table. " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. BillPaymentCreditCard table. TxnID:" + _tempBillPaymentCreditCard.TxnID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


End Class
