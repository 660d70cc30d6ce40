' Moves estimate transactions between QuickBooks and the database in three directions:
' PopulateBlock pulls all estimates in iterator blocks, RefreshFromQB pulls changed estimates
' after optionally reconciling deletions, and UpdateQB pushes database rows flagged as refresh,
' update, add or delete. The paths pass little through parameters and share class-level state
' instead: estimateList, estimateListToUpd, dataReaderObject, and globals such as gResponse,
' gStatusCode, gStatusMessage, gRetCount and gIDKEYUpdating. Each request call is followed by code
' that reads those globals. Each stage checks gCancel, raises CancelEvent and stops when it is
' set. Exceptions are logged and recorded with NewError, and the Functions return False instead of
' rethrowing.
Partial Public Class Estimates

#Region "Populating Block"

    ''' <summary>
    ''' Full load: the first query opens an iterator and returns the first block with its counts,
    ''' that block is written, then the loop fetches further blocks until the count is reached.
    ''' Returns True only when the loop finishes without cancel or exception.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try

            ' Both counters restart at zero so progress and the running total describe this run
            ' only.
            gRecordSent = 0

            mRecordCount = 0

            estimateList = New List(Of Estimate)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True starts a new iterator; after this call the code reads gRetCount,
            ' gIteratorRemainingCount and gIteratorID.
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Estimate, True)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkEstimateQueryRs(estimateList)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Table preparation happens only in "del" mode and only when gTableHasRecords is
            ' False: with gCreateTablesFromScratch the parent and both line tables are recreated,
            ' otherwise their rows are cleared. In any other mode new rows are added to what is
            ' already there.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "estimatelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("estimatelineret", True)
                DeleteRecordFromDB("estimatelinegroupret", True)
            End If

            ' The connection is opened after table preparation and before the first write.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(estimateList)

            ' The expected total is this block plus what the iterator still holds. Example:
            ' gRetCount "100" and gIteratorRemainingCount "250" give gtotalRecord 350 and
            ' mRecordCount 100, so the loop runs; blocks of 100, 100 and 50 bring the count to 350
            ' and end it. A non-numeric count makes Integer.Parse throw into the Catch.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass continues the iterator opened by the first query through gIteratorID. The
            ' loop ends when the summed block counts reach the total, or when a block comes back
            ' empty.
            Do While mRecordCount < gtotalRecord

                estimateList = New List(Of Estimate)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' False continues the iterator named by gIteratorID instead of opening a new one.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Estimate, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the empty check; a zero block adds nothing and exits,
                ' so the loop cannot spin when the remaining count was larger than what actually
                ' arrives.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit Do

                WalkEstimateQueryRs(estimateList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(estimateList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Estimate  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populating Block", ex.Message)
            Return False
        End Try

    End Function

#End Region

#Region "Refresh Records"

    ''' <summary>
    ''' Incremental pull: optional deleted-transaction handling, one refresh request, then status
    ''' checks decide whether the returned estimates are written. Returns True only when status is
    ''' "0" and the write ran; the "no match" messages are logged as info but still return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing Estimate Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Estimate Table.")

            gRecordSent = 0

            estimateList = New List(Of Estimate)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions are handled before the refresh query; errors inside that Sub are logged
            ' there and do not stop the refresh.
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.Estimate)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means no usable answer came back, and gStatusMessage carries the
            ' reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "Estimate: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Status codes are compared as strings: "-1" stops here, "0" means the query
            ' succeeded.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Estimate: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkEstimateQueryRs(estimateList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress totals are set to this refresh's record count, since no iterator counts
                ' exist on this path.
                gtotalRecord = estimateList.Count
                gRecordSent = 0

                SendResponseToDatabase(estimateList)

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Estimate table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Estimate table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' If it gets here then there was a problem
            glog.LogEntry(gError, "Error Refreshing Estimate table. " & gStatusMessage, gMyName, False)

            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Estimate table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries transactions deleted in QuickBooks for this table and, depending on two independent
    ''' flags, removes them from the database, sends them to the database as deleted records, or
    ''' both.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try

            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.Estimate)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then

                WalkTxnDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then

                    Dim wasDeleted As Boolean = True

                    ' Child rows are removed before the estimate row and its "transaction" row,
                    ' all keyed by TxnID. wasDeleted starts True and is passed to both parent
                    ' deletes; the entry goes to the TxnDeleted log only if it is True afterwards.
                    For Each itemTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        DeleteChildRecordFromDB("linkedtxnret", itemTxnDeletedRet.TxnID)
                        DeleteChildRecordFromDB("estimatelineret", itemTxnDeletedRet.TxnID)
                        DeleteChildRecordFromDB("estimatelinegroupret", itemTxnDeletedRet.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, itemTxnDeletedRet.TxnID, wasDeleted)
                        DeleteTxnRecordFromDB("transaction", itemTxnDeletedRet.TxnID, wasDeleted)
                        If wasDeleted Then
                            glog.LogEntry(gInfo, CStr(itemTxnDeletedRet.PrintData()), "TxnDeleted", False)
                        End If
                    Next

                End If

                If gSendDeletedRecordsToDatabase Then
                    For Each itemTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(itemTxnDeletedRet)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Estimate table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Update Record QB"

    ''' <summary>
    ''' Push: gathers database rows marked refresh, update, add and delete into one list in that
    ''' order, attaches each estimate's line rows, then dispatches each record by its Operation
    ''' value. A failure on one record is logged and the loop moves on; only cancel or an error
    ''' outside the loop returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. Estimate table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Estimate table.")

            gRecordSent = 0

            Dim index As Integer = 1

            ' Request/response XML pairs are collected per TxnID; the lists are replaced at the
            ' start so earlier runs do not mix in.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))

            estimateListToUpd = New List(Of Estimate)

            ' Each of the four readers may be Nothing, which skips that group. All share
            ' dataReaderObject, so each is closed before the next one is assigned.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim estimateTemporal As Estimate = New Estimate
                    estimateTemporal.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(estimateTemporal)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim estimateTemporal As Estimate = New Estimate
                    estimateTemporal.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(estimateTemporal)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim estimateTemporal As Estimate = New Estimate
                    estimateTemporal.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(estimateTemporal)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim estimateTemporal As Estimate = New Estimate
                    estimateTemporal.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(estimateTemporal)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Here we are populating the EstimateLineRet table from the Database to send to QuickBooks.
            For Each _tempEstimate As Estimate In estimateListToUpd
                ' Only estimatelineret rows are loaded here, keyed by the estimate's TxnID, so the
                ' add and update calls have the lines to send.
                dataReaderObject = GetDataRecordsByTableChildName("estimatelineret", _tempEstimate.TxnID)
                Do While dataReaderObject.Read
                    Dim estimateLineRetTemp As EstimateLineRet = New EstimateLineRet
                    estimateLineRetTemp.SetDataFromDB(dataReaderObject)
                    _tempEstimate.estimateLineRetList.Add(estimateLineRetTemp)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Per-operation totals come from the table entry for gCurrentTableNameDB;
            ' DeleteRecords reports gRecordDeleted against gRecordDeleteCount.
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount

            For Each _tempEstimate As Estimate In estimateListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch because RefreshRecords
                    ' reads them rather than its argument, and NewError records gIDKEYUpdating.
                    gIDKEYUpdating = _tempEstimate.TxnID
                    gUserData = _tempEstimate.UserData
                    If _tempEstimate.Operation = "delete" Then DeleteRecords(_tempEstimate)
                    If _tempEstimate.Operation = "add" Then AddRecords(_tempEstimate, index)
                    If _tempEstimate.Operation = "update" Then ModRecords(_tempEstimate, index)
                    If _tempEstimate.Operation = "refresh" Then RefreshRecords(_tempEstimate)
                    ' index advances on success and on failure, so it stays the 1-based position
                    ' in the list; the third record gets 3 even if the second threw. A failed
                    ' record skips the cancel check for that pass.
                    index = index + 1
                Catch ex As Exception
                    index = index + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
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
            glog.LogEntry(gError, "Error Updating QuickBooks Estimate table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Re-reads one estimate by gIDKEYUpdating and writes it over the database copy, then marks the
    ''' row with "Refreshed".
    ''' </summary>
    Private Sub RefreshRecords(_tempEstimate As Estimate)

        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.Estimate, gIDKEYUpdating)

            GetAttributes(TableNameQB)

            ' Writing happens only when severity is not "Error" and a response exists. If the walk
            ' yields no estimate, First throws and the Catch logs it.
            If Not gStatusSeverity = "Error" And Not gResponse = "" Then

                estimateList = New List(Of Estimate)
                WalkEstimateQueryRs(estimateList, gResponse, False, False)

                ' UserData from the database row is copied onto the fetched estimate so the
                ' rewritten row keeps it.
                estimateList.First.UserData = gUserData

                SendResponseToDatabase(estimateList)

                gOperationResult = "Refreshed"
                SetOperationFieldTxnID(TableNameDB, estimateList.First.TxnID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The no-match case adds a warning but still falls through to the error log and
                ' NewError.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                glog.LogEntry(gError, "Error Refreshing database Estimate Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one estimate in QuickBooks and, when gRefreshDatabase is set, its rows in the
    ''' database. Trial mode returns before any request with only a warning, so no error is recorded
    ''' for that row.
    ''' </summary>
    Private Sub DeleteRecords(_tempEstimate As Estimate)

        Try

            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteTxnRecordFromQB(_tempEstimate.TxnID, TableNameQB)

            ' Request and response are recorded whatever the outcome; the stored response also
            ' includes gResponseQBError.
            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest))
            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, gResponse & gResponseQBError))

            ' gRecordDeleted is a running count across records, reported against
            ' gRecordDeleteCount, for example 3 of 5.
            If gStatusCode = "0" Then
                GlobalVariable.gRecordDeleted += 1
                RaiseEvent RecordEvent(GlobalVariable.gRecordDeleted, GlobalVariable.gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempEstimate.TxnID, gMyName, False)

                If GlobalVariable.gRefreshDatabase Then

                    ' Database cleanup runs only after QuickBooks confirmed the delete; the parent
                    ' row goes first, then children keyed by TxnID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempEstimate.TxnID, False)

                    'Deleting records from table linkedtxnret and estimatelineret directly from the Database
                    'This table is populated after we receive the XML output from QuickBooks.
                    DeleteChildRecordFromDB("linkedtxnret", _tempEstimate.TxnID)
                    DeleteChildRecordFromDB("estimatelineret", _tempEstimate.TxnID)

                    'Here eliminate records from EstimateLineGroupRet table
                    DeleteChildRecordFromDB("estimatelinegroupret", _tempEstimate.TxnID)
                    ' Lines belonging to a group are keyed by the group's TxnLineID, so they are
                    ' removed per group in addition to the TxnID-keyed delete above.
                    For Each _tempLineGroup As EstimateLineGroupRet In _tempEstimate.estimateLineGroupRetList
                        DeleteChildRecordFromDB("estimatelineret", _tempLineGroup.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempEstimate.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Estimate. Record: " & _tempEstimate.TxnID & ". " & gStatusMessage, gMyName, False)
                ' The row is marked "Error" only when gSetOperationFieldToResult is on; otherwise
                ' the failure is recorded only in the log and through NewError.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region


End Class
