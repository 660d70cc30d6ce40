' Copies credit card credit transactions between QuickBooks and the database in both directions.
' PopulateBlock loads every record in batches: one QuickBooks iterator call starts the run and
' later calls continue it until the expected count is reached. RefreshFromQB writes only changed
' records, and can first process deleted transactions through HandlesDeletedTxnFromQB; both gather
' item ListIDs into gTxnLineItemIDKEY. UpdateQB collects pending database rows with their expense
' and item lines and sends each one to a routine chosen by its operation. All steps share
' module-level state such as dataReaderObject, the credit lists and the status globals, and check
' gCancel between stages; a cancelled run leaves through Exit Function and returns False.
Imports Enumerations

Partial Public Class CreditCardCredits

    ''' <summary>
    ''' Populate Block. This will retrieve the records if the amount is more than the limit total number count that DB can handle
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            ' Counters are reset at the start of every populate, so mRecordCount counts only this
            ' run's batches.
            gRecordSent = 0
            mRecordCount = 0
            creditCardCreditList = New List(Of CreditCardCredit)

            'Get records from QuickBooks
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If
            ' True with an empty iterator ID starts a new QuickBooks iterator; the loop below
            ' passes gIteratorID with False to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCredit, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)

            'Inserts the records to DB
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Clearing happens only in "del" mode when gTableHasRecords is False: the table is
            ' either recreated or emptied, depending on gCreateTablesFromScratch. In any other
            ' mode the rows are appended to the existing data.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                Call gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                Call DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The connection is opened only after the first batch has been fetched. If it fails,
            ' the run logs the error and leaves through Exit Function, which returns False.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Exit Function
            Else
                Call SendResponseToDatabase(creditCardCreditList)
            End If

            ' The expected total is the first batch plus what the iterator still holds. For
            ' example, gRetCount "500" and gIteratorRemainingCount "1200" give 1700, and the loop
            ' runs until mRecordCount reaches 1700. Non-numeric text makes Integer.Parse throw,
            ' which the Catch turns into False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            Call TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord

                creditCardCreditList = New List(Of CreditCardCredit)
                'Get records from QuickBooks
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
                ' Each later call continues the same iterator through gIteratorID instead of
                ' starting a new one.
                GetRecordAndDataStart(TableNameQB, qbTableName.CreditCardCredit, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
                ' The batch count is added before the zero check; adding zero leaves the count
                ' unchanged.
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty batch ends the loop even if the total was not reached, so an overstated
                ' remaining count cannot loop forever.
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)

                'Inserts the records to DB
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
                Call SendResponseToDatabase(creditCardCreditList)
                ' The trace is saved after every batch with the running count.
                Call TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            Return (True)

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block CreditCardCredit  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Populating Block ", ex.Message, "")

            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Refreshes the table from QuickBooks
    ''' </summary>
    ''' <returns></returns>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CreditCardCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing CreditCardCredit Table.")

            gRecordSent = 0
            creditCardCreditList = New List(Of CreditCardCredit)
            'Get records from QuickBooks
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' Deleted transactions are processed before the refresh query. That method catches its
            ' own exceptions, so a failure there is logged and the refresh still goes ahead.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.CreditCardCredit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            'Check if the operation was successful.
            If gResponse = "" Then
                glog.LogEntry(gError, "CreditCardCredit: " & gStatusMessage, gMyName, False)
                Return (False)
            End If
            ' Runs only once a non-empty response has been confirmed above; the status checks
            ' below follow it.
            Call GetAttributes(TableNameQB)

            ' "-1" fails at once and "0" continues with the refresh. Any other code is told apart
            ' by its exact status message text.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "CreditCardCredit: " & gStatusMessage, gMyName, False)
                Return (False)
            End If

            If gStatusCode = "0" Then
                ' The refresh trace is saved before the records are walked and written.
                Call TraceRefreshSave(TableNameQB)
                Call WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)
                'Inserts the records to DB
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                Dim credit As CreditCardCredit

                ' gtotalRecord here is the number of refreshed credits, not a QuickBooks count.
                gtotalRecord = creditCardCreditList.Count
                gRecordSent = 0

                ' Collects each distinct, non-empty item ListID from the lines just received from
                ' QuickBooks.
                For Each credit In creditCardCreditList
                    For Each lineRet In credit.itemLineRetList
                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False And lineRet.ItemRef_ListID <> "" Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                ' A single accumulator credit gathers the item lines the database still holds for
                ' every refreshed TxnID. These are read before SendResponseToDatabase writes the
                ' new data, so items from both the old and the new version of a transaction reach
                ' gTxnLineItemIDKEY.
                credit = New CreditCardCredit
                For Each listedCredit As CreditCardCredit In creditCardCreditList
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", listedCredit.TxnID)
                    While dataReaderObject.Read
                        Dim lineRet = New ItemLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        credit.itemLineRetList.Add(lineRet)
                    End While
                    dataReaderObject.Close()
                Next

                For Each lineRet In credit.itemLineRetList
                    ' This pass does not filter out empty ListIDs.
                    If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                    End If
                Next

                Call SendResponseToDatabase(creditCardCreditList)
                Return (True)
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This exact message means nothing changed. It is logged as information but still
                ' returns False, like a failure.
                glog.LogEntry(gInfo, "CreditCardCredit table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return (False)
            ElseIf gStatusMessage = "CreditCardCredit table. A query request did not find a matching object in QuickBooks" Then
                'No matching records in QuickBooks.
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return (False)
            Else
                glog.LogEntry(gError, "Error Refreshing CreditCardCredit table. " & gStatusMessage, gMyName, False)
                Return (False)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CreditCardCredit table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Refreshing ", ex.Message, "")

            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Processes the transactions QuickBooks reports as deleted. It keeps no return value and
    ''' catches its own exceptions, so the caller goes on either way.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.CreditCardCredit)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                ' The walk fills gTxnDeletedRetList, which the rest of this method reads as the
                ' list of deletions reported by QuickBooks.
                WalkTxnDeletedRetQueryRs()
                Dim txnDeletedRetDb = New List(Of TxnDeletedRet)

                ' Loads the deletions already recorded in the txndeleted table, so that newly
                ' reported ones can be told apart from them.
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    Dim deletedRet = New TxnDeletedRet
                    deletedRet.SetDataFromDB(dataReaderObject)
                    txnDeletedRetDb.Add(deletedRet)
                End While
                dataReaderObject.Close()

                Dim txnDeletedListToDel = New List(Of String)
                ' Keeps only TxnIDs not yet in the database. For example, QuickBooks reporting A,
                ' B and C while the database holds B leaves A and C.
                For Each txnDeletedRetQB In gTxnDeletedRetList 'The deleted list in QB
                    Dim alreadyInDb As Boolean = False
                    For Each txnDeletedRetDBTemp In txnDeletedRetDb 'records,if any in the DB
                        If txnDeletedRetQB.TxnID = txnDeletedRetDBTemp.TxnID Then
                            alreadyInDb = True
                            Exit For
                        End If
                    Next
                    If alreadyInDb = False Then
                        txnDeletedListToDel.Add(txnDeletedRetQB.TxnID)
                    End If
                Next

                ' Item lines of the newly deleted transactions are read before the child rows are
                ' removed below. Reversing the order would lose their item ListIDs before they
                ' reach gTxnLineItemIDKEY.
                Dim deletedCreditList = New List(Of CreditCardCredit)
                For Each txnID In txnDeletedListToDel
                    Dim credit = New CreditCardCredit
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", txnID)
                    While dataReaderObject.Read
                        Dim lineRet = New ItemLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        credit.itemLineRetList.Add(lineRet)
                    End While
                    dataReaderObject.Close()
                    deletedCreditList.Add(credit)
                Next

                For Each credit In deletedCreditList
                    For Each lineRet In credit.itemLineRetList
                        If gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                ' Deletion covers every transaction in gTxnDeletedRetList, including ones already
                ' recorded in txndeleted.
                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' The flag is set once, before the loop. Whether an entry is logged for a
                    ' transaction depends on its value after the two calls below.
                    Dim blnDeleteNothingFromDB = True
                    For Each deletedRet In gTxnDeletedRetList
                        ' Child line rows are deleted before the parent and transaction rows for
                        ' the same TxnID.
                        DeleteChildRecordFromDB("expenselineret", deletedRet.TxnID)
                        DeleteChildRecordFromDB("itemlineret", deletedRet.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", deletedRet.TxnID)

                        DeleteTxnRecordFromDB(TableNameDB, deletedRet.TxnID, blnDeleteNothingFromDB)
                        DeleteTxnRecordFromDB("transaction", deletedRet.TxnID, blnDeleteNothingFromDB)
                        If blnDeleteNothingFromDB = True Then
                            glog.LogEntry(gInfo, deletedRet.PrintData(), "TxnDeleted", False)
                        End If
                    Next
                End If

                ' All reported deletions are sent, not only the new ones found above.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each deletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(deletedRet)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB CreditCardCredit table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Update QuickBooks table with the records from database
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' index is the 1-based position in creditCardCreditListToUpd. It goes up for every record,
        ' including deletes, refreshes and failures, so the third record always gets 3.
        Dim index As Integer
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CreditCardCredit table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. CreditCardCredit table.")

            gRecordSent = 0
            index = 1

            ' The request and response XML lists are rebuilt for each run, so they hold only this
            ' run's exchanges.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            creditCardCreditListToUpd = New List(Of CreditCardCredit)
            'Query Database to create qbXML to update
            RaiseEvent StatusEvent("Querying database...")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            Else
                'Get record to be added
                dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
                ' Each query may return Nothing, which is skipped. Rows are appended in the order
                ' refresh, update, add, delete, and the dispatch loop below handles them in that
                ' order.
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        Dim credit = New CreditCardCredit
                        credit.SetDataFromDB(dataReaderObject)
                        creditCardCreditListToUpd.Add(credit)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        Dim credit = New CreditCardCredit
                        credit.SetDataFromDB(dataReaderObject)
                        creditCardCreditListToUpd.Add(credit)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read
                        'Add the record to the ArrayList
                        Dim credit = New CreditCardCredit
                        credit.SetDataFromDB(dataReaderObject)
                        creditCardCreditListToUpd.Add(credit)
                    End While
                    dataReaderObject.Close()
                End If

                dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
                If dataReaderObject IsNot Nothing Then
                    While dataReaderObject.Read

                        Dim credit = New CreditCardCredit
                        credit.SetDataFromDB(dataReaderObject)
                        creditCardCreditListToUpd.Add(credit)
                    End While
                    dataReaderObject.Close()
                End If
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function

            End If

            ' Attaches each credit's stored expense and item lines before dispatch. These readers
            ' are not checked for Nothing.
            For Each credit In creditCardCreditListToUpd

                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", credit.TxnID)
                While dataReaderObject.Read

                    Dim expLineRet = New ExpenseLineRet
                    expLineRet.SetDataFromDB(dataReaderObject)
                    credit.expenseLineRetList.Add(expLineRet)

                End While
                dataReaderObject.Close()


                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", credit.TxnID)
                While dataReaderObject.Read

                    Dim lineRet = New ItemLineRet
                    lineRet.SetDataFromDB(dataReaderObject)
                    credit.itemLineRetList.Add(lineRet)

                End While
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next


            RaiseEvent StatusEvent("Database queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' The counts come from the table entry for gCurrentTableNameDB, not from TableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each credit In creditCardCreditListToUpd
                Try
                    ' These globals are set before the dispatch so the called routines can read
                    ' them. The error report in the Catch uses gIDKEYUpdating.
                    gIDKEYUpdating = credit.TxnID
                    gUserData = credit.UserData
                    ' Operation is compared by exact lowercase text. A record with any other value
                    ' is skipped, but index still goes up.
                    If (credit.Operation = "delete") Then
                        Call DeleteRecords(credit)
                    End If
                    If (credit.Operation = "add") Then
                        Call AddRecords(credit, index)
                    End If
                    If (credit.Operation = "update") Then
                        Call ModRecords(credit, index)
                    End If
                    If (credit.Operation = "refresh") Then
                        Call RefreshRecords(credit)
                    End If
                    index += 1
                Catch ex As Exception
                    ' A failed record is logged and counted in index, and the loop goes on with
                    ' the next record instead of stopping the run.
                    index += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCredit table. TxnID:" & credit.TxnID & ". " & ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If
            Next
            ' The update trace is saved only when the loop finishes without being cancelled.
            Call TraceUpdateSave(TableNameQB)
            Return (True)

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CreditCardCredit table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", ex.Message, "")

            Return (False)
        End Try
    End Function

End Class
