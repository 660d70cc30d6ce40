' Moves Charge transactions between QuickBooks and the database. PopulateBlock pulls charges in
' iterator blocks, RefreshFromQB pulls one refresh query's results, and UpdateQB sends database
' rows marked refresh, update, add or delete back to QuickBooks. Every step talks through shared
' globals: a QuickBooks call leaves gResponse, gStatusCode, gStatusMessage, gRetCount or
' gIteratorID behind, and the next lines read them before another request overwrites them. Walked
' records collect in chargeList and are written with SendResponseToDatabase. Between stages
' gCancel is checked, raising CancelEvent and returning False, and each Catch logs and calls
' NewError instead of rethrowing.
Imports SDKDB10
Imports SDKCoreForQuickBooks
Imports Enumerations
Partial Public Class Charges

    ''' <summary>
    ''' Each block is walked into a fresh chargeList and written before the next block is requested,
    ''' so only one block is held in memory. Returns True once the loop ends, and False on cancel,
    ''' on a missing database connection or on any exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0


            ' mRecordCount sums the records QuickBooks has returned in this run, and the loop
            ' below compares it with gtotalRecord, so it must start at zero.
            mRecordCount = 0
            chargeList = New List(Of Charge)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True with an empty ID starts a new query; the later blocks pass False with
            ' gIteratorID instead.
            GetRecordAndDataStart(TableNameQB, qbTableName.Charge, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkChargeQueryRs(chargeList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Clearing happens after the first block is queried but before anything is sent. Both
            ' delete-mode branches need gTableHasRecords to be False: the table is rebuilt when
            ' tables are created from scratch, otherwise its rows are deleted. Append mode leaves
            ' existing rows alone.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The connection is needed before the first SendResponseToDatabase; without it the run
            ' is logged as an error and cancelled.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            SendResponseToDatabase(chargeList)
            ' The total is fixed after the first block as returned plus remaining. For example,
            ' 500 returned and 1200 remaining gives 1700, so the loop runs until the summed
            ' gRetCount values reach 1700, or a block comes back empty. Non-numeric counts throw
            ' and end in the Catch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' The first block's count seeds the running total that the loop compares with
            ' gtotalRecord.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do Until mRecordCount >= gtotalRecord
                ' A new list for each block keeps records from an earlier block from being sent
                ' again.
                chargeList = New List(Of Charge)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, qbTableName.Charge, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before the zero test, and a zero block leaves the loop even
                ' if the total is not reached. With a total of 1700 and blocks of 500, 500 and 0,
                ' the loop exits at 1000.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit Do
                End If
                WalkChargeQueryRs(chargeList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(chargeList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Charge  table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one refresh request and writes all matching records in a single pass, without blocks.
    ''' Status "0" returns True. Status "-1", the two exact no-match messages and any other status
    ''' all return False, so callers cannot tell "no changes" from a failure by the result.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Charge table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Charge table.")
            gRecordSent = 0
            chargeList = New List(Of Charge)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' This runs before the refresh request, so the gStatusCode, gStatusMessage and
            ' gResponse read below come from the refresh query, not from the deleted-transaction
            ' query.
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Charge)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response leaves nothing to parse, so GetAttributes is skipped and
            ' gStatusMessage is logged instead.
            If gResponse = "" Then
                glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName, False)
                Return False
            ElseIf gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkChargeQueryRs(chargeList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress for this pass is measured against the records just walked, and
                ' gRecordSent is reset right before sending.
                gtotalRecord = chargeList.Count
                gRecordSent = 0
                SendResponseToDatabase(chargeList)
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Charge table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Charge table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing Charge table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Charge table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted Charge transactions and walks them into gTxnDeletedRetList.
    ''' Two flags, which can both be on, decide whether the matching database rows are removed and
    ''' whether the deletions themselves are stored. Exceptions are logged here, so RefreshFromQB
    ''' goes on with its own query.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Charge)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim _res As Boolean = True
                    ' For each TxnID, the linkedtxnret child rows are removed before the Charge
                    ' row and the transaction row.
                    For Each _TxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        DeleteChildRecordFromDB("linkedtxnret", _TxnDeletedRet.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, _TxnDeletedRet.TxnID, _res)
                        DeleteTxnRecordFromDB("transaction", _TxnDeletedRet.TxnID, _res)
                        ' The deleted transaction is logged only when _res is True after the two
                        ' row deletes.
                        If _res Then glog.LogEntry(gInfo, CStr(_TxnDeletedRet.PrintData()), "TxnDeleted", False)
                    Next
                End If
                If gSendDeletedRecordsToDatabase Then
                    For Each _TxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(_TxnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Charge table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Gathers database rows from four queries (refresh, update, add, delete, in that order) into
    ''' one list, then dispatches each row by its Operation value. A failing record is logged and
    ''' skipped, and cancellation is checked after every record.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Charge table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Charge table.")
            gRecordSent = 0
            ' j is the 1-based position of the record in chargeListToUpd, passed to AddRecords and
            ' ModRecords. It goes up for every record, including failures and unknown operations:
            ' the third record gets 3 even if the second threw.
            Dim j As Integer = 1
            ' Both lists start empty on each run; DeleteRecords appends one request and one
            ' response for each TxnID.
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()
            chargeListToUpd = New List(Of Charge)
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Each reader is closed before dataReaderObject is reassigned, and a Nothing reader
            ' just skips that group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempRecord As New Charge
                    _tempRecord.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempRecord)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempRecord As New Charge
                    _tempRecord.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempRecord)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempRecord As New Charge
                    _tempRecord.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempRecord)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempRecord As New Charge
                    _tempRecord.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempRecord)
                End While
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' These counts come from the current table's entry; gRecordDeleteCount is the total
            ' reported with each RecordEvent in DeleteRecords.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount
            For Each _Charge As Charge In chargeListToUpd
                Try
                    ' These globals are set for each record before dispatch. RefreshRecords
                    ' queries by gIDKEYUpdating and copies gUserData back, and per-record errors
                    ' are tagged with it.
                    gIDKEYUpdating = _Charge.TxnID
                    gUserData = _Charge.UserData
                    ' Operation must match one of these lowercase words exactly; any other value
                    ' dispatches nothing, and only j advances.
                    If _Charge.Operation = "delete" Then DeleteRecords(_Charge)
                    If _Charge.Operation = "add" Then AddRecords(_Charge, j)
                    If _Charge.Operation = "update" Then ModRecords(_Charge, j)
                    If _Charge.Operation = "refresh" Then RefreshRecords(_Charge)
                    j += 1
                Catch ex As Exception
                    j += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Charge table. TxnID:" & _Charge.TxnID & ". " & ex.Message, gMyName, False)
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
            glog.LogEntry(gError, "Error Updating QuickBooks Charge table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-queries one transaction by the TxnID in gIDKEYUpdating, overwrites the database row with
    ''' the response and marks the row "Refreshed". A failed query is logged and recorded with
    ''' NewError.
    ''' </summary>
    Private Sub RefreshRecords(_tempCharge As Charge)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            SendRequestToQB_TxnID(TableNameQB, qbTableName.Charge, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs both a severity other than "Error" and a non-empty response.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                chargeList = New List(Of Charge)
                WalkChargeQueryRs(chargeList, gResponse, False, False)
                ' First needs at least one walked charge; an empty list throws and ends in the
                ' Catch. The database row's UserData is put back onto the refreshed record.
                chargeList.First.UserData = gUserData
                SendResponseToDatabase(chargeList)
                ' gOperationResult is set immediately before SetOperationFieldTxnID, the same
                ' order as in DeleteRecords' error path.
                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, chargeList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match result gets this extra warning and is still logged as an error and
                ' recorded with NewError below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then glog.LogEntry(gWarning, "Charge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                glog.LogEntry(gError, "Error Refreshing database Charge Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Trial mode only logs a warning and deletes nothing. Otherwise the delete is sent to
    ''' QuickBooks and, on status "0", counted and reported through RecordEvent. The database row is
    ''' removed only when gRefreshDatabase is set. A failure is recorded, and with
    ''' gSetOperationFieldToResult the row's operation field is marked "Error".
    ''' </summary>
    Private Sub DeleteRecords(_tempCharge As Charge)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempCharge.TxnID, TableNameQB)
            ' The request and the response are kept for every attempt, success or not; the
            ' response text is gResponse with gResponseQBError appended.
            gRequestXmlList.Add(Tuple.Create(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempCharge.TxnID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCharge.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    ' Here the Charge row is deleted before its linkedtxnret children, the
                    ' opposite order from HandlesDeletedTxnFromQB.
                    DeleteTxnRecordFromDB(TableNameDB, _tempCharge.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCharge.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Charge. Record: " & _tempCharge.TxnID & ". " & gStatusMessage, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
