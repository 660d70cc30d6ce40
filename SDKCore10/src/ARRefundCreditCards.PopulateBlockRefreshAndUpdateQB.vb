Option Explicit On

Imports System.Xml
Imports Enumerations
Partial Public Class ARRefundCreditCards

    ''' <summary>
    ''' Pulls every refund from QuickBooks in iterator blocks and writes each block to the database
    ''' as it arrives. Returns False on cancel or error.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            ' Resetting allows the same instance to be populated more than once.
            mRecordCount = 0 'In case we are refreshing the same instance we reset the record count to zero
            aRRefundCreditCardList = New List(Of ARRefundCreditCard)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            ' True starts a new iterator, so this first request returns only the first block.
            GetRecordAndDataStart(TableNameQB, qbTableName.ARRefundCreditCard, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "")
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            ' The table is recreated or emptied only after QuickBooks has answered. A cancel or
            ' failed query before this point leaves existing rows untouched.
            If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then 'recreate table from scratch
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            Else
                If gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then 'do a delete only
                    DeleteRecordFromDB(TableNameDB)
                End If
            End If
            ' The connection is opened after any table reset, and before any rows are written.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ARRefundCreditCard Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            SendResponseToDatabase(aRRefundCreditCardList)
            ' The total is fixed once, from the first block: records returned plus the iterator's
            ' remaining count. For example, 100 returned with 250 remaining gives 350, so the loop
            ' below keeps fetching until mRecordCount reaches 350. A count that is not numeric
            ' makes Integer.Parse throw, and the catch below then returns False.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount) 'As one or more iterator calls are performed the gIteratorRemainingCount decrement while the mRecordCount increments the same amount
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString())
            While (mRecordCount < gtotalRecord)
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent() 'This event is setup at the collection class 
                    Return False
                End If
                ' False continues the iterator begun by the first request, using gIteratorID,
                ' instead of starting a new query.
                GetRecordAndDataStart(TableNameQB, qbTableName.ARRefundCreditCard, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent() 'This event is setup at the collection class 
                    Return False

                End If
                ' The count grows by each block's return count before the block is walked. The
                ' loop ends once these increments add up to the total set after the first
                ' block, or when a block comes back empty.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "")
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent() 'This event is setup at the collection class 
                    Return False
                End If
                SendResponseToDatabase(aRRefundCreditCardList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ARRefundCreditCard" & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pulls only changed refunds and writes them to the database, optionally removing those
    ''' deleted in QuickBooks first. Returns False on cancel, error or no changes.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ARRefundCreditCard Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ARRefundCreditCard Table.")
            gRecordSent = 0
            aRRefundCreditCardList = New List(Of ARRefundCreditCard) 'We put this here to allow the refresh from QB button to call this method multiple times
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            If gHandlesDeletedTxnFromQB Then
                ' Deletions are handled before the change query. Errors inside are logged and
                ' swallowed, so the refresh still goes ahead.
                HandlesDeletedTxnFromQB()    'This function allows to delete records in database that were deleted in QB but are still in DB
            End If
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ARRefundCreditCard)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            ' An empty response means the request failed and the error was already trapped by the
            ' send function.
            If gResponse = "" Then 'Validates if there NO is a response from QB we had an error during the proccess. Funciton SendRequestToQB traps the errors
                glog.LogEntry(gError, "ARRefundCreditCard: " & gStatusMessage, gMyName, False)
                Return False
            End If
            'Populates all the attributes from the table nodes in the xml response
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, "", False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent() 'This event is setup at the collection class 
                    Return False
                End If
                ' For a refresh, progress is measured against the records in this single response.
                gtotalRecord = aRRefundCreditCardList.Count
                gRecordSent = 0
                SendResponseToDatabase(aRRefundCreditCardList)
                Return True
            Else
                ' Both "no matching object" messages are compared by exact text and mean nothing
                ' changed. They return False without an error entry.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "ARRefundCreditCard table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                Else
                    If gStatusMessage = "ARRefundCreditCard table. A query request did not find a matching object in QuickBooks" Then
                        glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                        Return False
                    End If
                End If
                glog.LogEntry(gError, "Error Refreshing ARRefundCreditCard table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the transactions deleted in QuickBooks, then deletes them from the database, records
    ''' them, or both, depending on the flags.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ARRefundCreditCard)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase = True Then
                    'We need to delete the records from the database
                    Dim firstTime As Boolean = True
                    For Each etTxn As TxnDeletedRet In gTxnDeletedRetList ' gTxnDeletedRetList was populated during the WalkTxnDeletedRetQueryRs() function
                        Dim aRRefundCreditCard As New ARRefundCreditCard
                        aRRefundCreditCard.TxnID = etTxn.TxnID
                        'here we read the child records to then delete them before the parent record
                        dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", aRRefundCreditCard.TxnID)
                        Do While dataReaderObject.Read()
                            Dim appliedToTxnRet As New AppliedToTxnRet
                            appliedToTxnRet.SetDataFromDB(dataReaderObject)
                            aRRefundCreditCard.appliedToTxnRetList.Add(appliedToTxnRet)
                        Loop
                        dataReaderObject.Close()
                        For Each appliedToTxn As AppliedToTxnRet In aRRefundCreditCard.appliedToTxnRetList
                            dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", appliedToTxn.TxnID)
                            Do While dataReaderObject.Read()
                                Dim linkedTxn As New LinkedTxn
                                linkedTxn.SetDataFromDB(dataReaderObject)
                                appliedToTxn.linkedTxnList.Add(linkedTxn)
                            Loop
                            dataReaderObject.Close()
                        Next
                        For Each appliedToTxn As AppliedToTxnRet In aRRefundCreditCard.appliedToTxnRetList
                            'Delete the child records
                            DeleteChildRecordFromDB("linkedtxnret", appliedToTxn.TxnID)
                        Next
                        'Then we delete its child records
                        DeleteChildRecordFromDB("appliedtotxnret", aRRefundCreditCard.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, etTxn.TxnID, firstTime)
                        ' The matching row in the shared transaction table is removed too, so it
                        ' does not outlive the deleted refund.
                        DeleteTxnRecordFromDB("transaction", etTxn.TxnID, firstTime) 'In the database the Transaction record replicates all transactions that exists in QB
                        If firstTime = True Then
                            glog.LogEntry(gInfo, CStr(etTxn.PrintData()), "TxnDeleted", False)
                        End If
                    Next
                End If
                ' This is independent of the delete flag. Deleted transactions can be both removed
                ' from their tables and recorded in the database.
                If gSendDeletedRecordsToDatabase = True Then
                    'We need to send the deleted records to the database
                    For Each etxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(etxnDeleted)
                    Next
                End If


            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Sends database rows marked for refresh, insert or delete to QuickBooks. Returns True even
    ''' when single records fail, since those are only logged.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ARRefundCreditCard table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ARRefundCreditCard table.")
            gRecordSent = 0
            Dim tempSeq As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            aRRefundCreditCardListToUpd = New List(Of ARRefundCreditCard)
            'First we add the records to be updated
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB) 'dataReaderObject must be set each time
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim aRRefundCreditCard As New ARRefundCreditCard
                    aRRefundCreditCard.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCardListToUpd.Add(aRRefundCreditCard)
                Loop
                dataReaderObject.Close()
            End If
            'Second we add the records to be inserted
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If gCancel Then
                If Not dataReaderObject Is Nothing Then dataReaderObject.Close()
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim aRRefundCreditCard As New ARRefundCreditCard
                    aRRefundCreditCard.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCardListToUpd.Add(aRRefundCreditCard)

                Loop
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            'Third we add the records to be deleted
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    Dim aRRefundCreditCard As New ARRefundCreditCard
                    aRRefundCreditCard.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCardListToUpd.Add(aRRefundCreditCard)

                Loop
                dataReaderObject.Close()
            End If
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            For Each aRRefundCreditCard As ARRefundCreditCard In aRRefundCreditCardListToUpd
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", aRRefundCreditCard.TxnID)
                Do While dataReaderObject.Read()
                    Dim appliedToTxnRet As New AppliedToTxnRet
                    appliedToTxnRet.SetDataFromDB(dataReaderObject)
                    aRRefundCreditCard.appliedToTxnRetList.Add(appliedToTxnRet)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent() 'This event is setup at the collection class 
                    Return False
                End If
            Next
            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return False
            End If
            ' The counts come from the entry named by gCurrentTableNameDB, not TableNameDB, so the
            ' caller must set it to this table first.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount
            ' The list holds refreshes first, then inserts, then deletes, and each record is sent
            ' in that order.
            For Each aRRefundCreditCard As ARRefundCreditCard In aRRefundCreditCardListToUpd
                ' A failing record is logged and skipped, and the remaining records are still
                ' sent.
                Try
                    ' These globals are read by RefreshRecords for the TxnID to query and the user
                    ' data to keep, so they must be set before each dispatch.
                    gIDKEYUpdating = aRRefundCreditCard.TxnID
                    gUserData = aRRefundCreditCard.UserData
                    If aRRefundCreditCard.Operation = "delete" Then
                        DeleteRecords(aRRefundCreditCard)
                    End If
                    If aRRefundCreditCard.Operation = "add" Then
                        AddRecords(aRRefundCreditCard, tempSeq)
                    End If
                    If aRRefundCreditCard.Operation = "refresh" Then
                        RefreshRecords(aRRefundCreditCard)
                    End If
                    ' The sequence starts at 1 and advances once per record, also on failure or an
                    ' unknown operation, so the third record always gets 3.
                    tempSeq += 1
                    If gCancel Then
                        RaiseEvent CancelEvent() 'This event is setup at the collection class 
                        Return False
                    End If
                Catch ex As Exception
                    tempSeq += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ARRefundCreditCard table. TxnID:" & aRRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                End Try
            Next aRRefundCreditCard
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ARRefundCreditCard table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one transaction from QuickBooks by TxnID and overwrites its database row.
    ''' </summary>
    Private Sub RefreshRecords(_tempARRefundCreditCard As ARRefundCreditCard)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent() 'This event is setup at the collection class 
                Return
            End If
            ' The query uses gIDKEYUpdating, which UpdateQB set from this record's TxnID.
            SendRequestToQB_TxnID(TableNameQB, qbTableName.ARRefundCreditCard, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' A response is written only when severity is not Error and a response exists.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                aRRefundCreditCardList = New List(Of ARRefundCreditCard)
                WalkARRefundCreditCardQueryRs(aRRefundCreditCardList, gResponse, False)
                ' First throws if the response held no record, and the catch below logs it.
                ' UserData is copied from the database row so the refresh does not lose it.
                aRRefundCreditCardList.First.UserData = gUserData
                SendResponseToDatabase(aRRefundCreditCardList)
                gOperationResult = "Refreshed"
                ' The operation field is updated only after the row has been written.
                SetOperationFieldTxnID(TableNameDB, aRRefundCreditCardList.First.TxnID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The warning is added on top of the error entry below; it does not replace it.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ARRefundCreditCard is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database ARRefundCreditCard Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By TxnID from QuickBooks. ARRefundCreditCard table. TxnID:" & _tempARRefundCreditCard.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
