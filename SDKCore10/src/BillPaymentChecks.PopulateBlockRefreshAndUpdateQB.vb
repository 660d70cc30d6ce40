' Copies BillPaymentCheck transactions between QuickBooks and the database in three ways: a full
' populate fetched in batches, a refresh of changes that can first remove deleted transactions,
' and a push of database rows marked for add, update, delete or refresh. The methods share
' module-level state rather than passing values. Query helpers leave their results in globals such
' as gResponse, gRetCount, gIteratorID and gStatusCode, and the walk, attribute and send steps
' read those globals afterward, so each query must run before the steps that consume it. gCancel
' is checked between stages, and a set flag raises CancelEvent and makes the public methods return
' False.
Imports Enumerations

Partial Public Class BillPaymentChecks
#Region "Properties and Variables"

#End Region

#Region "TxnQueryRq"
    ''' <summary>
    ''' Pulls every record in batches. The first query starts an iterator with (True, ""), and later
    ''' queries continue it with gIteratorID. The expected total is the first batch count plus the
    ''' remaining count, and the loop runs until mRecordCount reaches it. For example, a first batch
    ''' of 500 with 1200 remaining gives 1700, and three more batches of 500, 500 and 200 bring
    ''' mRecordCount to 1700, which ends the loop.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Counters are reset on every call so that a second populate does not add to the
            ' totals left by an earlier run.
            gRecordSent = 0
            mRecordCount = 0

            ' A fresh list is built for each batch, so each SendResponseToDatabase call sends only
            ' the records from the current response.
            billPaymentCheckList = New List(Of BillPaymentCheck)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If Not gCancel Then
                GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCheck, True, "")
            Else
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("QuickBooks Queried")
            If Not gCancel Then
                WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
            Else
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' In "del" mode the table is cleared only when gTableHasRecords is False, either by
            ' recreating it or by deleting its rows. Any other gAppendData value keeps the
            ' existing rows and appends. This happens after the first batch is queried but before
            ' anything is sent.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The connection is opened once, before the first send. Later batches reuse it without
            ' checking it again.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(billPaymentCheckList)
            ' The total is fixed from the first response only. Counts in later batches never
            ' change it, so the loop relies on mRecordCount reaching this number or on an empty
            ' batch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                billPaymentCheckList = New List(Of BillPaymentCheck)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If Not gCancel Then
                    ' Passing False with the iterator ID continues the existing iterator instead
                    ' of starting a new query.
                    GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCheck, False, gIteratorID)
                Else
                    RaiseEvent CancelEvent()
                    Return False
                End If
                RaiseEvent StatusEvent("QuickBooks Queried")
                If Not gCancel Then
                    ' gRetCount here is the count from this batch's query, so it is added before
                    ' the batch is walked. An empty batch ends the loop.
                    mRecordCount += Integer.Parse(gRetCount)
                    If Integer.Parse(gRetCount) = 0 Then
                        Exit Do
                    End If
                    WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
                Else
                    RaiseEvent CancelEvent()
                    Return False
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(billPaymentCheckList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            ' True means the loop finished without cancellation. It does not check how many
            ' records the database accepted.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block BillPaymentCheck  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "")
            Return False
        End Try
    End Function

#Region "Refresh Region"
    ''' <summary>
    ''' Runs a single refresh request with no batching loop, optionally preceded by purging deleted
    ''' transactions. It returns True only when gStatusCode is "0" and the records were walked and
    ''' sent. The "no matching object" status means nothing changed, so it is logged as info but
    ''' still returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing BillPaymentCheck Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing BillPaymentCheck Table.")
            gRecordSent = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If Not gCancel Then
                If gHandlesDeletedTxnFromQB Then
                    HandlesDeletedTxnFromQB()
                End If
                SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.BillPaymentCheck)
            Else
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means the request itself failed. This is checked before
            ' GetAttributes, which works from the response, and gStatusMessage carries the reason
            ' into the log.
            If gResponse = "" Then
                glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' "-1" is handled as a failure before the success check, so no walk or send happens
            ' for it.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Here the progress total is the number of walked records, unlike PopulateBlock,
                ' which takes it from the iterator counts.
                gtotalRecord = billPaymentCheckList.Count
                gRecordSent = 0
                SendResponseToDatabase(billPaymentCheckList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "BillPaymentCheck table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "BillPaymentCheck table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing BillPaymentCheck table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BillPaymentCheck table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries deleted BillPaymentCheck transactions and, when enabled, removes each one from the
    ''' database from the children up: linked rows, then applied-to rows, then the main table row,
    ''' then the "transaction" row. Errors are logged and not rethrown, so RefreshFromQB goes on to
    ''' its refresh request even if this step fails.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.BillPaymentCheck)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' retVal is declared once outside the loop and shared by every deleted
                    ' transaction. The TxnDeleted log entry is written only when it is True after
                    ' the deletes.
                    Dim retVal As Boolean = True
                    For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        Dim billPayCheck As New BillPaymentCheck
                        billPayCheck.TxnID = txnDeleted.TxnID

                        ' Children are read back before deleting because linkedtxnret rows are
                        ' keyed by the applied-to TxnID. Those IDs would be lost once the
                        ' appliedtotxnret rows are deleted. Each reader is closed before the
                        ' shared dataReaderObject is reused.
                        dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", billPayCheck.TxnID)
                        Do While dataReaderObject.Read
                            Dim appliedTxn As New AppliedToTxnRet
                            appliedTxn.SetDataFromDB(dataReaderObject)
                            billPayCheck.appliedToTxnRetList.Add(appliedTxn)
                        Loop
                        dataReaderObject.Close()

                        For Each appliedTxn As AppliedToTxnRet In billPayCheck.appliedToTxnRetList
                            dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", appliedTxn.TxnID)
                            Do While dataReaderObject.Read
                                Dim linkedItem As New LinkedTxn
                                linkedItem.SetDataFromDB(dataReaderObject)
                                appliedTxn.linkedTxnList.Add(linkedItem)
                            Loop
                            dataReaderObject.Close()
                        Next

                        For Each appliedItem As AppliedToTxnRet In billPayCheck.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", appliedItem.TxnID)
                        Next

                        DeleteChildRecordFromDB("appliedtotxnret", billPayCheck.TxnID)

                        DeleteTxnRecordFromDB(TableNameDB, txnDeleted.TxnID, retVal)

                        DeleteTxnRecordFromDB("transaction", txnDeleted.TxnID, retVal)

                        If retVal Then
                            glog.LogEntry(gInfo, CStr(txnDeleted.PrintData), "TxnDeleted", False)
                        End If
                    Next
                End If
                ' This is independent of the deletion flag, so deleted transactions can be both
                ' removed from the table and recorded in the database.
                If gSendDeletedRecordsToDatabase Then
                    For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(txnDeleted)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB BillPaymentCheck table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub
#End Region

#End Region

#Region "UpdateQB Region"
    ''' <summary>
    ''' Gathers database rows to push, reading refresh, update, add and delete rows in that order,
    ''' which becomes the processing order. It loads each row's applied-to and set-credit children,
    ''' then dispatches each record on its Operation value. intResponse starts at 1 and goes up once
    ''' per record, failures included. For example, an add that is third in the list gets 3.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BillPaymentCheck table.", gMyName, False)
            Dim intResponse As Integer
            RaiseEvent StatusEvent("Updating to QuickBooks. BillPaymentCheck table.")
            gRecordSent = 0
            intResponse = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            billPaymentCheckListToUpd = New List(Of BillPaymentCheck)

            ' A reader that comes back as Nothing is skipped, so a category with no reader simply
            ' adds no records.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim checkRecord As New BillPaymentCheck
                    checkRecord.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(checkRecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim checkRecord As New BillPaymentCheck
                    checkRecord.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(checkRecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim checkRecord As New BillPaymentCheck
                    checkRecord.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(checkRecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim checkRecord As New BillPaymentCheck
                    checkRecord.SetDataFromDB(dataReaderObject)
                    billPaymentCheckListToUpd.Add(checkRecord)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Children are loaded for every gathered record, including deletes and refreshes, and
            ' cancellation is checked after each record.
            For Each checkItem As BillPaymentCheck In billPaymentCheckListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", checkItem.TxnID)

                Do While dataReaderObject.Read
                    Dim appliedTxn As New AppliedToTxnRet
                    appliedTxn.SetDataFromDB(dataReaderObject)
                    checkItem.appliedToTxnRetList.Add(appliedTxn)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Set-credit rows belong to applied-to entries and are keyed by the applied-to TxnID.
            ' This is why the applied-to lists must already be filled by the loop above.
            For Each checkItem As BillPaymentCheck In billPaymentCheckListToUpd
                For Each appliedTxn As AppliedToTxnRet In checkItem.appliedToTxnRetList
                    dataReaderObject = GetDataRecordsByTableChildName("setcredit", appliedTxn.TxnID)

                    Do While dataReaderObject.Read
                        Dim creditItem As New SetCredit
                        creditItem.SetDataFromDB(dataReaderObject)
                        appliedTxn.setCreditList.Add(creditItem)
                    Loop
                    dataReaderObject.Close()
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                Next
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The expected counts come from the table-list entry for gCurrentTableNameDB and are
            ' stored before any record is dispatched.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each checkItem As BillPaymentCheck In billPaymentCheckListToUpd
                Try
                    ' The handlers read the current record's ID and UserData from these globals.
                    ' RefreshRecords, for instance, builds its request from gIDKEYUpdating, not
                    ' from its parameter.
                    gIDKEYUpdating = checkItem.TxnID
                    gUserData = checkItem.UserData
                    ' Operation is compared as an exact string. A value other than these four runs
                    ' no handler but still advances intResponse.
                    If checkItem.Operation = "delete" Then
                        DeleteRecords(checkItem)
                    End If

                    If checkItem.Operation = "add" Then
                        AddRecords(checkItem, intResponse)
                    End If

                    If checkItem.Operation = "update" Then
                        ModRecords(checkItem, intResponse)
                    End If

                    If checkItem.Operation = "refresh" Then
                        RefreshRecords(checkItem)
                    End If
                    intResponse += 1
                Catch ex As Exception
                    intResponse += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCheck table. TxnID:" + checkItem.TxnID + ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' This save is reached only when the loop finishes without cancellation.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks BillPaymentCheck table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one transaction from QuickBooks by gIDKEYUpdating and overwrites the database copy,
    ''' keeping the UserData captured in UpdateQB. It then sets the row's operation field with
    ''' gOperationResult "Refreshed". The parameter is used only in the error log.
    ''' </summary>
    Private Sub RefreshRecords(_tempBillPaymentCheck As BillPaymentCheck)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            SendRequestToQB_TxnID(TableNameQB, qbTableName.BillPaymentCheck, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' The database is written only when the status severity is not "Error" and a response
            ' came back.
            If Not gStatusSeverity = "Error" And Not gResponse = "" Then
                billPaymentCheckList = New List(Of BillPaymentCheck)
                WalkBillPaymentCheckQueryRs(billPaymentCheckList, gResponse, False, False)
                ' First throws if the walk produced no records. That exception is caught below and
                ' logged under this record's TxnID.
                billPaymentCheckList.First.UserData = gUserData
                SendResponseToDatabase(billPaymentCheckList)
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, billPaymentCheckList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A not-found status adds a warning, and the general error entry and NewError are
                ' still recorded after it.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "BillPaymentCheck is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database BillPaymentCheck Table. " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. BillPaymentCheck table. TxnID:" + _tempBillPaymentCheck.TxnID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
End Class
