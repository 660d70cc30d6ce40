' Copies receive-payment records between QuickBooks and a relational database in three ways: a
' full populate read in blocks, an incremental refresh that can first remove transactions
' QuickBooks reports as deleted, and an update pass that sends database rows flagged for add,
' update, delete or refresh back to QuickBooks. All three share global state: the last QuickBooks
' response, its status code and message, the iterator counts, the cancel flag and the reusable
' dataReaderObject field. Each pass fills a list of ReceivePayment objects, either by walking a
' query response or by reading database rows. It then passes that list to SendResponseToDatabase
' or to per-record operations. Cancellation is checked between stages and stops the pass by
' raising CancelEvent and returning False.
Imports Enumerations
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Public Class ReceivePayments

    ''' <summary>
    ''' TableNameQB names the table in QuickBooks requests, error records and trace saves.
    ''' TableNameDB names the database table that rows are created in, deleted from and read from.
    ''' </summary>
    Public Const TableNameQB As String = "ReceivePayment"
    Public Const TableNameDB As String = "receivepayment"

    ''' <summary>
    ''' Reads every receive payment from QuickBooks in iterator blocks and writes each block to the
    ''' database. Returns True when the block loop finishes. Returns False on cancel, on a failed
    ''' connection or on any exception, which is logged and recorded through NewError.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Counters start at zero, so mRecordCount counts only the records fetched in this
            ' populate.
            gRecordSent = 0
            mRecordCount = 0
            receivePaymentList = New List(Of ReceivePayment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The True argument with no iterator ID marks the first request. The requests inside
            ' the loop pass False together with gIteratorID.
            GetRecordAndDataStart(TableNameQB, qbTableName.ReceivePayment, True)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkReceivePaymentQueryRs(receivePaymentList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is prepared only in "del" mode when gTableHasRecords is False. Building
            ' from scratch recreates the table; otherwise its rows are deleted. Any other
            ' combination leaves the table as it is. This runs after the first block is walked, so
            ' that block is still sent afterwards.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The connection is opened only after the table is prepared. If it fails, the code
            ' logs the error, raises CancelEvent and sends nothing.
            If (OpenDatabaseConnection() = False) Then
                glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(receivePaymentList)

            ' The total is the first block's count plus the count the iterator reports as
            ' remaining. For example, 100 returned and 250 remaining give a total of 350 with
            ' mRecordCount at 100, so the loop keeps fetching until 350 records are counted. A
            ' non-numeric count makes Integer.Parse throw, and the Catch turns that into False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString())
            While mRecordCount < gtotalRecord
                receivePaymentList = New List(Of ReceivePayment)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continues the same iterator, so each pass returns the next block rather than
                ' starting over.
                GetRecordAndDataStart(TableNameQB, qbTableName.ReceivePayment, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the block is walked and sent, so the saved trace
                ' includes this block. An empty block ends the loop.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                ' Walking and sending happen only for a non-empty block, because the empty case
                ' has already left the loop.
                WalkReceivePaymentQueryRs(receivePaymentList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(receivePaymentList)

                ' The trace is saved after every block, so the saved count follows the progress
                ' through the table.
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ReceivePayment  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches from QuickBooks only what changed since the last run and writes it to the database.
    ''' Returns True only when the status code is "0" and the records have been sent. Every other
    ''' outcome, including cancel, an empty response or an exception, returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ReceivePayment Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ReceivePayment Table.")
            gRecordSent = 0
            receivePaymentList = New List(Of ReceivePayment)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted transactions are handled before the modified records are queried. Any
            ' failure in that step is logged inside HandlesDeletedTxnFromQB and does not stop the
            ' refresh.
            If gHandlesDeletedTxnFromQB = True Then
                HandlesDeletedTxnFromQB()
            End If

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ReceivePayment)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means the request produced nothing to parse. gStatusMessage is
            ' logged as the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePayment: " + gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)
            ' "-1" is logged as an error. "0" means records came back. The two exact no-match
            ' messages mean nothing changed and are logged as information. Any other status is an
            ' error. Every branch except "0" returns False.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ReceivePayment: " + gStatusMessage, gMyName)
                Return False
            ElseIf gStatusCode = "0" Then
                ' The refresh trace is saved before the records are walked and sent.
                TraceRefreshSave(TableNameQB)
                WalkReceivePaymentQueryRs(receivePaymentList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord is set to this list's size and gRecordSent is reset, so progress
                ' reporting measures only this refresh.
                gtotalRecord = receivePaymentList.Count
                gRecordSent = 0

                ' Each refreshed payment is also added to the shared
                ' gReceivePaymentListLinkedToInvoice list, which is not cleared in this method.
                For Each invoiceLinkedReceivePayment In receivePaymentList
                    gReceivePaymentListLinkedToInvoice.Add(invoiceLinkedReceivePayment)
                Next
                SendResponseToDatabase(receivePaymentList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ReceivePayment table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "ReceivePayment table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ReceivePayment table. " + gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ReceivePayment table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted receive-payment transactions. On status "0" it can delete each
    ''' one and its child rows from the database, and it can separately record the deleted list
    ''' itself, depending on two independent flags. Exceptions are logged and recorded but not
    ''' rethrown.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ReceivePayment)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase = True Then

                    Dim firstDeleteTxn As Boolean = True
                    For Each txnDeletedItem In gTxnDeletedRetList

                        Dim item As New ReceivePayment
                        item.TxnID = txnDeletedItem.TxnID

                        ' The applied-to rows are loaded before anything is deleted, because their
                        ' TxnIDs are the keys for the grandchild deletes below. Once the
                        ' appliedtotxnret rows are gone, those IDs could no longer be found.
                        dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", item.TxnID)
                        While (dataReaderObject.Read())
                            Dim appliedItem = New AppliedToTxnRet()
                            appliedItem.SetDataFromDB(dataReaderObject)
                            item.appliedToTxnRetList.Add(appliedItem)
                        End While
                        dataReaderObject.Close()
                        For Each li As AppliedToTxnRet In item.appliedToTxnRetList
                            dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", li.TxnID)
                            While (dataReaderObject.Read())
                                Dim linkedItem = New LinkedTxn()
                                linkedItem.SetDataFromDB(dataReaderObject)
                                li.linkedTxnList.Add(linkedItem)
                            End While
                            dataReaderObject.Close()
                        Next

                        'delete tables childs
                        For Each appliedToTxn As AppliedToTxnRet In item.appliedToTxnRetList
                            ' linkedtxnret and setcredit rows are keyed by the applied-to TxnID,
                            ' not by the payment's TxnID.
                            DeleteChildRecordFromDB("linkedtxnret", appliedToTxn.TxnID)
                            DeleteChildRecordFromDB("setcredit", appliedToTxn.TxnID)
                        Next
                        ' Children are removed first, then the payment row and its row in the
                        ' transaction table.
                        DeleteChildRecordFromDB("appliedtotxnret", item.TxnID)

                        ' firstDeleteTxn is never changed inside the loop, so it is True for every
                        ' item and each deleted transaction's data is logged.
                        DeleteTxnRecordFromDB(TableNameDB, txnDeletedItem.TxnID, firstDeleteTxn)
                        DeleteTxnRecordFromDB("transaction", txnDeletedItem.TxnID, firstDeleteTxn)
                        If firstDeleteTxn = True Then
                            glog.LogEntry(gInfo, txnDeletedItem.PrintData(), "TxnDeleted")
                        End If
                    Next
                End If

                ' Writing the deleted list does not depend on the deletion flag, so it can run
                ' even when no rows were removed.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each item In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(item)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ReceivePayment table. " + ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Collects database rows marked for update, add, delete and refresh into one list, in that
    ''' order. It then loads each row's applied-to children and their set-credit rows, and finally
    ''' dispatches each record by its Operation value. An exception in one record is logged and the
    ''' loop moves on to the next. Returns True after TraceUpdateSave unless the pass is cancelled
    ''' or an outer exception occurs.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ReceivePayment table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ReceivePayment table.")
            gRecordSent = 0
            Dim countData As Integer = 1
            ' Both XML lists are replaced, so they hold only this pass's requests and responses.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))

            receivePaymentListToUpd = New List(Of ReceivePayment)
            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A reader of Nothing means there are no rows of that kind, and that step is skipped.
            If Not (dataReaderObject Is Nothing) Then
                While (dataReaderObject.Read())
                    Dim newPayment = New ReceivePayment()
                    newPayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(newPayment)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While (dataReaderObject.Read())
                    Dim newPayment = New ReceivePayment()
                    newPayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(newPayment)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While (dataReaderObject.Read())
                    Dim newPayment = New ReceivePayment()
                    newPayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(newPayment)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While (dataReaderObject.Read())
                    Dim newPayment = New ReceivePayment()
                    newPayment.SetDataFromDB(dataReaderObject)
                    receivePaymentListToUpd.Add(newPayment)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Applied-to children are loaded for every payment before any set-credit rows, with a
            ' cancel check after each payment.
            For Each payment In receivePaymentListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", payment.TxnID)
                While (dataReaderObject.Read())
                    Dim appliedItem = New AppliedToTxnRet()
                    appliedItem.SetDataFromDB(dataReaderObject)
                    payment.appliedToTxnRetList.Add(appliedItem)
                End While
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            For Each payment In receivePaymentListToUpd
                For Each li As AppliedToTxnRet In payment.appliedToTxnRetList
                    ' Set-credit rows are keyed by the applied-to TxnID and attached to that
                    ' applied-to item.
                    dataReaderObject = GetDataRecordsByTableChildName("setcredit", li.TxnID)
                    If Not (dataReaderObject Is Nothing) Then
                        While (dataReaderObject.Read())
                            Dim creditItem = New SetCredit()
                            creditItem.SetDataFromDB(dataReaderObject)
                            li.setCreditList.Add(creditItem)
                        End While
                        dataReaderObject.Close()
                    End If
                Next
            Next
            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The counts come from the entry for gCurrentTableNameDB, not TableNameDB, so the
            ' caller must already have set the current table.
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount

            For Each payment In receivePaymentListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before the dispatch because
                    ' RefreshRecords and the error records read them instead of the record.
                    gIDKEYUpdating = payment.TxnID
                    gUserData = payment.UserData
                    ' Operation is matched against exact lowercase strings. Any other value does
                    ' nothing but still advances countData.
                    If payment.Operation = "delete" Then
                        DeleteRecords(payment)
                    End If

                    If payment.Operation = "add" Then
                        AddRecords(payment, countData)
                    End If

                    If payment.Operation = "update" Then
                        ModRecords(payment, countData)
                    End If

                    If payment.Operation = "refresh" Then
                        RefreshRecords(payment)
                    End If
                    countData += 1
                Catch ex As Exception
                    ' countData advances on failure too. With three records where the second
                    ' throws, the third still receives 3.
                    countData += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ReceivePayment table. TxnID:" + payment.TxnID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ReceivePayment table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches one transaction by gIDKEYUpdating, writes it back to the database with the saved
    ''' user data and marks its operation field "Refreshed". The parameter is used only in the
    ''' exception log.
    ''' </summary>
    Private Sub RefreshRecords(_tempReceivePayment As ReceivePayment)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            SendRequestToQB_TxnID(TableNameQB, qbTableName.ReceivePayment, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' The record is written only when the severity is not "Error" and the response is
            ' non-empty.
            If Not (gStatusSeverity = "Error") And Not (gResponse = "") Then
                receivePaymentList = New List(Of ReceivePayment)
                WalkReceivePaymentQueryRs(receivePaymentList, gResponse)
                ' First throws if the response held no payment. The Catch below logs that case
                ' with the TxnID.
                receivePaymentList.First.UserData = gUserData
                SendResponseToDatabase(receivePaymentList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, receivePaymentList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match message adds a warning, and the error log and NewError still follow
                ' for every failed refresh.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ReceivePayment is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database ReceivePayment Table. " + gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. ReceivePayment table. TxnID:" + _tempReceivePayment.TxnID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
