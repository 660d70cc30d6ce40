' Moves BuildAssembly transactions between QuickBooks and a database in both directions, together
' with their component item lines in the componentitemlineret child table. PopulateBlock does a
' full load in iterator-driven batches. RefreshFromQB pulls changed transactions, first
' reconciling deleted ones through HandlesDeletedTxnFromQB. UpdateQB pushes flagged database rows
' back by their Operation value, with RefreshRecords re-reading a single transaction. The methods
' share state through globals that the request helpers set, such as gResponse, gStatusCode,
' gStatusMessage, gRetCount and gIteratorID, so each helper must run before the code that reads
' them, and a gCancel check after each long step raises CancelEvent and returns.
Option Compare Binary
Option Explicit On

Imports Enumerations
Partial Public Class BuildAssemblies

#Region "Constants"

#End Region

#Region "Class Variables"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads every BuildAssembly from QuickBooks in iterator batches and writes each batch to the
    ''' database. Returns True when the loop finishes or a batch comes back empty. Returns False on
    ''' cancel, on a missing connection, or on any exception, including a non-numeric count that
    ''' Integer.Parse rejects.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            ' Both counters restart at zero so a repeated populate carries no totals from an
            ' earlier run.
            gRecordSent = 0
            mRecordCount = 0
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True with an empty iterator ID starts a new iteration; the calls in the loop below
            ' pass False and gIteratorID to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.BuildAssembly, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkBuildAssemblyQueryRs(
                    buildAssemblyList,
                    "",
                    False,
                    False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' In "del" mode, tables are cleared only when gTableHasRecords is False. With
            ' gCreateTablesFromScratch the parent and child tables are recreated; otherwise their
            ' rows are deleted, and the child table is handled alongside the parent in both
            ' branches.
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "componentitemlineret", gConnectionString)

            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("componentitemlineret", True)
            End If
            ' The connection is opened after the tables are prepared and before the first write,
            ' and a failure here ends the populate.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            SendResponseToDatabase(buildAssemblyList)
            ' The total is fixed from the first response only: records returned plus records still
            ' remaining. For example, 500 returned with 1200 remaining gives 1700, so the loop
            ' keeps fetching batches until mRecordCount reaches 1700, or a batch comes back empty.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Holds the number of records received so far, which the loop compares against
            ' gtotalRecord on each pass.
            Me.mRecordCount += Integer.Parse(gRetCount)
            Call TracePopulateSave(TableNameQB, Me.mRecordCount.ToString)
            ' Each pass starts a fresh list, so records from an earlier batch are never written
            ' again.
            While Me.mRecordCount < gtotalRecord
                buildAssemblyList = New List(Of BuildAssembly)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Continues the iteration started above, using the iterator ID from the previous
                ' response.
                GetRecordAndDataStart(TableNameQB, qbTableName.BuildAssembly, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' mRecordCount is increased before the zero check, and an empty batch ends the
                ' loop through Exit While even when mRecordCount has not reached gtotalRecord.
                Me.mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                WalkBuildAssemblyQueryRs(
                   buildAssemblyList,
                   "",
                   False,
                   False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(buildAssemblyList)
                Call TracePopulateSave(TableNameQB, Me.mRecordCount.ToString)
            End While
            Return True
        Catch ex As Exception
            ' Errors are logged and recorded through NewError rather than rethrown, so callers see
            ' only the False result.
            glog.LogEntry(gError, "Error Populating Block BuildAssembly  Table. " & ex.Message, gMyName)
            Call NewError(TableNameQB, "Populating Block", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pulls only changed BuildAssembly transactions and writes them to the database. Returns True
    ''' only when the response status code is "0"; every other outcome, including a "no matching
    ''' object" reply, returns False after logging.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing BuildAssembly Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing BuildAssembly Table.")
            gRecordSent = 0
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are reconciled before the refresh request, while their
            ' component lines are still in the database.
            If gHandlesDeletedTxnFromQB = True Then Call Me.HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.BuildAssembly)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response is treated as a failure and logs gStatusMessage.
            If gResponse = "" Then
                glog.LogEntry(gError, "BuildAssembly: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' The status checks below read gStatusCode and gStatusMessage after GetAttributes has
            ' run on this response.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "BuildAssembly: " & gStatusMessage, gMyName, False)
                Return False
            End If
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkBuildAssemblyQueryRs(
                   buildAssemblyList,
                   "",
                   False,
                   False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' gtotalRecord and gRecordSent are reset to this batch, so progress counts cover
                ' only the refreshed records.
                gtotalRecord = buildAssemblyList.Count
                gRecordSent = 0
                ' Collects each distinct item ListID referenced by the refreshed transactions,
                ' from both the assembly item and every component line, into gTxnLineItemIDKEY;
                ' the Contains check keeps out duplicates.
                For Each obj As BuildAssembly In buildAssemblyList
                    If gTxnLineItemIDKEY.Contains(obj.ItemInvAssemblyRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(obj.ItemInvAssemblyRef_ListID)
                    End If
                    For Each i As ComponentItemLineRet In obj.componentItemLineRetList
                        If gTxnLineItemIDKEY.Contains(i.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(i.ItemRef_ListID)
                        End If
                    Next
                Next
                ' One holder gathers the component lines already stored for every refreshed TxnID,
                ' so items that were on a transaction before this refresh are collected along with
                ' the new ones. Example: stored lines referencing items A and B, refreshed with
                ' only A, still add B.
                Dim _tempBuildAssembly As BuildAssembly = New BuildAssembly
                For Each buildAssembly As BuildAssembly In buildAssemblyList
                    dataReaderObject = GetDataRecordsByTableChildName("componentitemlineret", buildAssembly.TxnID)
                    While dataReaderObject.Read
                        Dim itemInvAssemblyChild As ComponentItemLineRet = New ComponentItemLineRet
                        itemInvAssemblyChild.SetDataFromDB(dataReaderObject)
                        _tempBuildAssembly.componentItemLineRetList.Add(itemInvAssemblyChild)
                    End While
                    dataReaderObject.Close()
                Next
                For Each _obj As ComponentItemLineRet In _tempBuildAssembly.componentItemLineRetList

                    If gTxnLineItemIDKEY.Contains(_obj.ItemRef_ListID) = False Then
                        gTxnLineItemIDKEY.Add(_obj.ItemRef_ListID)
                    End If
                Next
                ' Writes only after the ListID collection, while the database still holds the old
                ' component lines read above.
                Call SendResponseToDatabase(buildAssemblyList)
                Return True
            End If
            ' Both forms of the "no matching object" message are logged as information rather than
            ' errors, but still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "BuildAssembly table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If
            If gStatusMessage = "BuildAssembly table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing BuildAssembly table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BuildAssembly table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reconciles transactions that QuickBooks reports as deleted with the database. Any exception
    ''' is logged and swallowed, so RefreshFromQB goes on with its refresh.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.BuildAssembly)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                ' Loads the deleted-transaction rows already stored in the txndeleted table.
                Dim tempList As List(Of TxnDeletedRet) = New List(Of TxnDeletedRet)
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    Dim txnDeletedRet As TxnDeletedRet = New TxnDeletedRet
                    txnDeletedRet.SetDataFromDB(dataReaderObject)
                    tempList.Add(txnDeletedRet)
                End While
                dataReaderObject.Close()
                ' Keeps only the TxnIDs in gTxnDeletedRetList that are not yet in txndeleted,
                ' found by a linear scan of tempList for each entry.
                Dim toDeleteTxnIDKEYList As List(Of String) = New List(Of String)
                For Each obj As TxnDeletedRet In gTxnDeletedRetList
                    Dim found As Boolean = False
                    For Each tempObj As TxnDeletedRet In tempList
                        If obj.TxnID = tempObj.TxnID Then
                            found = True
                            Exit For
                        End If
                    Next
                    If found = False Then
                        toDeleteTxnIDKEYList.Add(obj.TxnID)
                    End If
                Next
                Dim tempBuildAssemblyList As List(Of BuildAssembly) = New List(Of BuildAssembly)
                For Each txnID As String In toDeleteTxnIDKEYList

                    Dim txnDeleted As BuildAssembly = New BuildAssembly
                    ' Child lines are read before any delete below, because the delete removes the
                    ' rows this query needs.
                    dataReaderObject = GetDataRecordsByTableChildName("componentitemlineret", txnID)
                    While dataReaderObject.Read
                        Dim itemInvAssemblyChild As ComponentItemLineRet = New ComponentItemLineRet
                        itemInvAssemblyChild.SetDataFromDB(dataReaderObject)
                        txnDeleted.componentItemLineRetList.Add(itemInvAssemblyChild)
                    End While
                    dataReaderObject.Close()
                    tempBuildAssemblyList.Add(txnDeleted)
                Next
                ' Adds the item ListIDs from those stored component lines to gTxnLineItemIDKEY,
                ' skipping any already present.
                For Each record As BuildAssembly In tempBuildAssemblyList
                    For Each _obj As ComponentItemLineRet In record.componentItemLineRetList
                        If gTxnLineItemIDKEY.Contains(_obj.ItemRef_ListID) = False Then
                            gTxnLineItemIDKEY.Add(_obj.ItemRef_ListID)
                        End If
                    Next
                Next
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim saveOperation As Boolean = True
                    ' Unlike the ListID collection, deletion runs over every entry in
                    ' gTxnDeletedRetList, including TxnIDs already in txndeleted. Child lines go
                    ' first, then the parent row, then the transaction row.
                    For Each obj As TxnDeletedRet In gTxnDeletedRetList
                        Call DeleteChildRecordFromDB("componentitemlineret", obj.TxnID)
                        Call DeleteTxnRecordFromDB(TableNameDB, obj.TxnID, saveOperation)
                        Call DeleteTxnRecordFromDB("transaction", obj.TxnID, saveOperation)
                        ' The record is logged under TxnDeleted only when saveOperation is still
                        ' True after the delete calls.
                        If saveOperation = True Then glog.LogEntry(gInfo, CStr(obj.PrintData), "TxnDeleted", False)
                    Next
                End If
                ' Independent of the deletion flag, each reported record can also be written to
                ' the database.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each TxnDeletedObj As TxnDeletedRet In gTxnDeletedRetList
                        Call SendTxnDeletedRecordsToDatabase(TxnDeletedObj)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB BuildAssembly table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes database-side changes for BuildAssembly back to QuickBooks. Returns True once every
    ''' queued row has been attempted, or False on cancel or on an exception outside the per-row
    ''' handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BuildAssembly table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. BuildAssembly table.")
            gRecordSent = 0
            ' Sequence number passed to AddRecords and ModRecords; it starts at 1 and rises once
            ' per row, whether the row succeeds or fails.
            Dim LocalCount As Integer = 1
            ' The request and response XML lists are reset, so this run's pairs are not mixed with
            ' an earlier run's.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            buildAssemblyListToUpd = New List(Of BuildAssembly)
            ' Rows are queued in a fixed order (refresh, update, add, then delete) and processed
            ' in that order; a reader returned as Nothing skips that group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim buildAssembly As New BuildAssembly
                    buildAssembly.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildAssembly)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim buildAssembly As New BuildAssembly
                    buildAssembly.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildAssembly)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim buildAssembly As New BuildAssembly
                    buildAssembly.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildAssembly)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim buildAssembly As New BuildAssembly
                    buildAssembly.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildAssembly)
                End While
                dataReaderObject.Close()
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Per-operation counts for the current table are copied from the table list before
            ' processing starts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount
            For Each buildAssembly As BuildAssembly In buildAssemblyListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are shared with the operation routines;
                    ' RefreshRecords queries by gIDKEYUpdating and restores gUserData.
                    gIDKEYUpdating = buildAssembly.TxnID
                    gUserData = buildAssembly.UserData
                    ' Each row is dispatched by its exact lowercase Operation value; a row with
                    ' any other value does nothing but still advances LocalCount.
                    If buildAssembly.Operation = "delete" Then
                        Call DeleteRecords(buildAssembly)
                    End If
                    If buildAssembly.Operation = "add" Then
                        Call AddRecords(buildAssembly, LocalCount)
                    End If
                    If buildAssembly.Operation = "update" Then
                        Call ModRecords(buildAssembly, LocalCount)
                    End If
                    If buildAssembly.Operation = "refresh" Then
                        Call RefreshRecords(buildAssembly)
                    End If
                    LocalCount = LocalCount + 1
                Catch ex As Exception
                    ' A failing row is logged with its TxnID and skipped, and Continue For also
                    ' skips the cancel check for that row.
                    LocalCount = LocalCount + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BuildAssembly table. TxnID:" & buildAssembly.TxnID & ". " & ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Saved only after the whole list has been processed; a cancel returns before reaching
            ' it.
            Call TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks BuildAssembly table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one transaction from QuickBooks by TxnID, overwrites its database copy, and marks
    ''' the row as refreshed. Failures are logged and recorded, not thrown, so UpdateQB moves on to
    ''' the next row.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempBuildAssembly As BuildAssembly)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The query uses gIDKEYUpdating, set by UpdateQB, not the parameter; the parameter
            ' appears only in the error log.
            SendRequestToQB_TxnID(TableNameQB, qbTableName.BuildAssembly, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Proceeds only when the severity is not "Error" and the response is non-empty.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                buildAssemblyList = New List(Of BuildAssembly)
                WalkBuildAssemblyQueryRs(
                    buildAssemblyList,
                    gResponse,
                    False,
                    False)
                ' The UserData read from the database row is copied onto the fetched record before
                ' saving, so it survives the overwrite. If the walk yields no records, First
                ' throws and the catch below logs it.
                buildAssemblyList.First.UserData = gUserData
                Call SendResponseToDatabase(buildAssemblyList)
                gOperationResult = "Refreshed"
                ' The operation field is set using the TxnID of the fetched record, with
                ' gOperationResult set to "Refreshed" just before.
                Call SetOperationFieldTxnID(TableNameDB, buildAssemblyList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A "no matching object" reply adds a warning, and the error entry below is still
                ' written in that case.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "BuildAssembly is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database BuildAssembly Table. " & gStatusMessage, gMyName, False)
                Call NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
