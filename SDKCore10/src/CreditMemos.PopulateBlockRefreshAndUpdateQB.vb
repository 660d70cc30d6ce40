Partial Public Class CreditMemos

    'Collections for parent table records  and its child tables records and for refresh table routine

    '********************
    'General property & method members
    'methods
    'Populate records from QB to DB
    'Refresh records from QB to DB
    'Update records from DB to QB
    '********************



    'GENERAL AND COMMON PURPOSE TABLE ROUTINES
    ''' <summary> Populate records from QuickBooks to the Database. Assume all records are deleted in Database. </summary>
    ''' <returns> true if successful </returns> 
    Private Function PopulateBlock() As Boolean
        ' Any exception is logged, recorded through NewError and returns False.
        Try

            'initialize global variables
            gRecordSent = 0
            ' Reset so the loop compares only this run's count with the total.
            mRecordCount = 0
            'creates new object(memory location)in CreditMemoList
            creditMemoList = New List(Of CreditMemo)
            RaiseEvent StatusEvent("Querying QuickBooks")
            'check for Cancel button event
            If gCancel Then
                ' Every cancel check raises CancelEvent and returns False. Batches already sent
                ' stay in the database.
                RaiseEvent CancelEvent()
                Return False
            End If

            'Send XML request to QuickBooks
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditMemo, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            'check for Cancel button event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'repeatable call due to iterator capability of quickbooks table
            'Parse returning XML data  from QuickBooks and  send to CreditMemoList
            'represents everything stored within the OSR tag in xml which contains information on the parent table fields
            WalkCreditMemoQueryRs(creditMemoList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")

            'check for Cancel button event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'delete all records from the creditmemo tableand its child tables
            'table ["creditmemo" and its child tables] does not have existing key ID from quickbooks to match to nothing to delete/replace
            'EXTERNAL FUNCTION: Delete records from the Database
            '====================================

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                ' Tables are cleared only in "del" mode when gTableHasRecords is False. With
                ' gCreateTablesFromScratch the three tables are recreated, otherwise their rows
                ' are deleted. In every other case nothing is cleared before sending.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "creditmemolinegroupret", gConnectionString)

            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("creditmemolineret", True)
                DeleteRecordFromDB("creditmemolinegroupret", True)
            End If

            '====================================
            'open connection
            'check for database connection
            'if application stops here disable output console database connection
            'EXTERNAL FUNCTION: Opens the database connection
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditMemo Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            'reports raw data
            'SENDRESPONSE
            'insert each object from the CreditMemoList into the corresponding ["creditmemo" and its child tables]
            SendResponseToDatabase(creditMemoList)

            'gRetCount is from xml response
            'gIteratorRemainingCount is from xml response
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            'mRecordCount is total number of records selected
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            'checks to see that every record from gtotalRecord has been reported/looped thru
            While mRecordCount < gtotalRecord
                ' Each pass fetches one more batch until mRecordCount reaches the total, or until a
                ' batch comes back empty. With 500 per batch and 1700 in all, this runs three more
                ' times, reaching 1000, 1500 and then 1700 when the last batch returns 200.
                creditMemoList = New List(Of CreditMemo)

                RaiseEvent StatusEvent("Querying QuickBooks")
                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'repeatable call due to iterator capability of quickbooks table
                'Send XML request to QuickBooks
                'gIteratorID is from xml response
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditMemo, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before the batch is parsed and sent, so the trace save below
                ' records what QuickBooks returned, not what was written.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                'Parse returning XML data  from QuickBooks and  send to CreditMemoList
                WalkCreditMemoQueryRs(creditMemoList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(creditMemoList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            'indicates Populate block has finished
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block CreditMemo  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary> Refresh records from QuickBooks to the Database. table to the Database have a matching record based on it's ID and  a record will be updated or inserted.  
    ''' Non-matching records need to be marked as deleted in the database.</summary>
    ''' <returns> true if successful </returns> 
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CreditMemo Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing CreditMemo Table.")

            gRecordSent = 0
            'creates new object in  CreditMemoList
            creditMemoList = New List(Of CreditMemo)

            RaiseEvent StatusEvent("Querying QuickBooks")
            'check for Cancel button event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'EXTERNAL FUNCTION:
            'returns/updates txndeleted table the ID of if not already in the txndeleted table
            'gHandlesDeletedTxnFromQB is from configuration file. Its an option
            'delets records from the DB. If new object CreditMemo Company matches the ID. 
            'Its a join between the individual tables and the creditmemo table itself. Gets rid of duplicates
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()

            '====================================
            'EXTERNAL FUNCTION:Send XML request to QuickBooks
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CreditMemo)
            RaiseEvent StatusEvent("QuickBooks Queried")

            'check for Cancel button event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'no response from QuickBooks
            If gResponse = "" Then
                ' An empty response means QuickBooks sent nothing back; the reason is in
                ' gStatusMessage.
                glog.LogEntry(gError, "CreditMemo: " & gStatusMessage, gMyName, False)
                Return False
            End If
            'checks/gets response xml element "status" attributes:code, serverity, and message
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "CreditMemo: " & gStatusMessage, gMyName, False)
                Return False
            End If
            'Does "status" xml element have attribute code equal to 0
            If gStatusCode = "0" Then
                'used for reporting SELECT REPORTRACE="trace" 
                'inserts the info into the REPORTRACE. updates REPORTRACE table if time row exists. else inserts table name and time
                TraceRefreshSave(TableNameQB)

                'Parse returning XML data  from QuickBooks and  send to CreditMemoList
                WalkCreditMemoQueryRs(creditMemoList, "", False, False)

                Dim memo As CreditMemo
                RaiseEvent StatusEvent("Sending records to database")
                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'gtotalRecord= number of objects ensures looping through every object 
                gtotalRecord = creditMemoList.Count
                gRecordSent = 0

                ' gTxnLineItemIDKEY keeps each ItemRef_ListID once, however many lines or memos
                ' use it.
                For Each listedMemo In creditMemoList
                    For Each lineRet In listedMemo.creditMemoLineRetList
                        'will only add unique items
                        If Not gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                'collects the line records stored in the database for these credit memos
                memo = New CreditMemo
                ' Stored lines of each changed memo are read, so item IDs the memo referenced
                ' before the change are collected as well as those in the new data. memo only
                ' holds these lines and is never sent.
                For Each listedMemo In creditMemoList
                    ' dataReaderObject is a shared field, so each reader must be closed before the
                    ' next query opens another.
                    dataReaderObject = GetDataRecordsByTableChildName("creditmemolineret", listedMemo.TxnID)
                    Dim new_creditMemoLineRet As CreditMemoLineRet
                    While dataReaderObject.Read
                        new_creditMemoLineRet = New CreditMemoLineRet
                        new_creditMemoLineRet.SetDataFromDB(dataReaderObject)
                        memo.creditMemoLineRetList.Add(new_creditMemoLineRet)
                    End While
                    dataReaderObject.Close()
                Next

                For Each lineRet In memo.creditMemoLineRetList
                    'will only add unique items
                    If Not gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) Then
                        gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                    End If
                Next

                'gtotalRecord= number of objects, once gRecordSent = gtotalRecord then reporrtrace comes to an enf
                SendResponseToDatabase(creditMemoList)
                Return True
            Else
                'used to tell you if no records have changed since the last populate/refresh to the database
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    ' Both "no matching object" texts mean nothing changed and are logged as
                    ' information, yet the method still returns False, as on error. The match is
                    ' on the exact text.
                    glog.LogEntry(gInfo, "CreditMemo table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                ElseIf gStatusMessage = "CreditMemo table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing CreditMemo table. " & gStatusMessage, gMyName, False)
                    Return False
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CreditMemo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False
        End Try
    End Function

    '****   help function for RefreshFromQB      ****
    Private Sub HandlesDeletedTxnFromQB()
        Dim memo As CreditMemo
        Dim lineRet As CreditMemoLineRet

        Dim new_txnDeletedRet As TxnDeletedRet

        ' This local list hides the creditMemoList field, so the list RefreshFromQB is filling is
        ' left untouched.
        Dim creditMemoList As List(Of CreditMemo)
        Dim creditMemoIdList As List(Of String)
        Dim creditMemoId As String

        Try

            'we don't need to create the txndeleted table at this time.  We will later.  
            'We are just making this call to get the records and see which ones apply to this table
            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.CreditMemo)
            ' Only status code "0" leads to reading or deleting anything. Any other code leaves
            ' the database as it was, and the refresh goes on.
            GetAttributesTxnDeleted()
            'Does "status" xml element have attribute code equal to 0
            If gStatusCode = "0" Then
                'XML for TxDeletedRec
                'represents everything stored within the OSR tag in xml which contains information on many fields in the txndeleted table
                WalkTxnDeletedRetQueryRs()

                'Create a list of   object to work with. From the txndeleted table
                Dim txnDeletedListFromDB As List(Of TxnDeletedRet) = New List(Of TxnDeletedRet)

                'Read db records from txndeleted table. 
                'grab all records from the txndeleted table, fill an object if found and add in into a new object list
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    new_txnDeletedRet = New TxnDeletedRet
                    new_txnDeletedRet.SetDataFromDB(dataReaderObject)
                    txnDeletedListFromDB.Add(new_txnDeletedRet)
                End While
                dataReaderObject.Close()

                'list stores ID to be used by the getDatarecordsbychild command
                creditMemoIdList = New List(Of String)
                'find records that are in the xml file but not in the table.
                For Each txnDeletedRetQB In gTxnDeletedRetList
                    ' A matching TxnID jumps to label 100 and skips the Add, so only IDs not yet
                    ' in the txndeleted table reach creditMemoIdList.
                    For Each new_txnDeletedRet In txnDeletedListFromDB
                        If txnDeletedRetQB.TxnID = new_txnDeletedRet.TxnID Then
                            GoTo 100
                        End If
                    Next
                    'add ID into creditMemoIdList if txn not found
                    creditMemoIdList.Add(txnDeletedRetQB.TxnID)
100:
                Next

                'used to instantiate new object in function GetDataRecordsByTableChildName and is used with loop to create list with table names to be used to 
                'find ids by table and then remove them from the table if set to true on the config/xml file
                creditMemoList = New List(Of CreditMemo)
                ' Only the newly found IDs have their stored lines read. Each memo here only holds
                ' lines for collecting item IDs; its TxnID is never set.
                For Each creditMemoId In creditMemoIdList
                    memo = New CreditMemo

                    'list stores ID to be used by the getDatarecordsbychild command 
                    dataReaderObject = GetDataRecordsByTableChildName("creditmemolineret", creditMemoId)
                    While dataReaderObject.Read
                        lineRet = New CreditMemoLineRet
                        lineRet.SetDataFromDB(dataReaderObject)
                        memo.creditMemoLineRetList.Add(lineRet)
                    End While
                    dataReaderObject.Close()
                    creditMemoList.Add(memo)
                Next

                For Each memo In creditMemoList
                    For Each lineRet In memo.creditMemoLineRetList
                        'will only add unique items
                        If Not gTxnLineItemIDKEY.Contains(lineRet.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(lineRet.ItemRef_ListID)
                        End If
                    Next
                Next

                'will delete records in the table based on set to true in config/xml file
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim recDeletedOK As Boolean
                    recDeletedOK = True
                    'delete any records in the database that's there txnid = what is in the deleted table
                    For Each new_txnDeletedRet In gTxnDeletedRetList
                        ' Deleting and sending below use every ID in gTxnDeletedRetList, not only
                        ' the new ones in creditMemoIdList. Child tables are cleared before the
                        ' creditmemo and transaction rows.
                        DeleteChildRecordFromDB("linkedtxnret", new_txnDeletedRet.TxnID)
                        DeleteChildRecordFromDB("creditmemolineret", new_txnDeletedRet.TxnID)
                        DeleteChildRecordFromDB("creditmemolinegroupret", new_txnDeletedRet.TxnID)
                        DeleteTxnRecordFromDB(TableNameDB, new_txnDeletedRet.TxnID, recDeletedOK)
                        DeleteTxnRecordFromDB("transaction", new_txnDeletedRet.TxnID, recDeletedOK)
                        ' recDeletedOK is set True once before the loop and handed to both
                        ' deletes; the entry is logged only while it is still True.
                        If recDeletedOK Then
                            glog.LogEntry(gInfo, new_txnDeletedRet.PrintData(), "TxnDeleted", False)
                        End If
                    Next
                End If

                'if Send deleted records to database config file is enabled, reports deleted
                If gSendDeletedRecordsToDatabase Then
                    For Each new_txnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(new_txnDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB CreditMemo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub


    '****** UPDATE *************
    ''' <summary> Update records from a table in the Database to QuickBooks. TUpdate the QuickBooks enterprise as needed (Update,Add,Delete,Refresh) 
    ''' The operation field is used to know which operation to request to QB.
    ''' </summary>
    ''' <returns> true if successful </returns> 
    Public Function UpdateQB() As Boolean
        Dim memo As CreditMemo
        ' linecounter starts at 1 and rises by one per record, failed ones included, so the third
        ' record in the list gets 3.
        Dim linecounter As Integer

        Try
            'reporting glogentry
            'logs to error log file to mark the beginning of the update function
            glog.LogEntry(gInfo, "Updating to QuickBooks. CreditMemo table.", gMyName, False)
            'reporting STATUS
            RaiseEvent StatusEvent("Updating to QuickBooks. CreditMemo table.")
            'initialize gRecordSent to 0
            gRecordSent = 0

            'increments line numbers as needed
            linecounter = 1

            'clears the response lists
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both lists are replaced with new ones, so entries from an earlier table do not carry
            ' over.
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))

            'creates list to be used 
            creditMemoListToUpd = New List(Of CreditMemo)


            'searches creditmemo table for records to refresh
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                'put table rows into a list
                While dataReaderObject.Read
                    memo = New CreditMemo
                    memo.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(memo)
                End While
                ' The reader is closed before the next query reuses dataReaderObject.
                dataReaderObject.Close()
            End If

            'EXTERNAL FUNCTION: Selects from the specified table based on conditional equals whether record has an operation.
            'and txnID does NOT start with 'UpdTxnIDKEY'.  Inserts data from db table into object and object into list
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    memo = New CreditMemo
                    memo.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(memo)
                End While
                dataReaderObject.Close()
            End If

            'EXTERNAL FUNCTION:
            'Selects from the specified table based on TxnID starts with 'UpdTxnIDKEY'.
            'Inserts data from db table into object and object into list
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    memo = New CreditMemo
                    memo.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(memo)
                End While
                dataReaderObject.Close()
            End If

            'select the record of the specified table Operation=delete
            'puts those records in a new list
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    memo = New CreditMemo
                    memo.SetDataFromDB(dataReaderObject)
                    creditMemoListToUpd.Add(memo)

                End While
                dataReaderObject.Close()
            End If

            'check for Cancel button event
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'loops through each object in the list and reads its lines from the child table. Assigns data to line object and adds to the credit memo's list
            For Each listedMemo In creditMemoListToUpd

                ' All lines are read before any request is sent, so AddRecords and ModRecords get
                ' the full line list. Cancelling in this loop leaves QuickBooks unchanged.
                dataReaderObject = GetDataRecordsByTableChildName("creditmemolineret", listedMemo.TxnID)
                Dim new_creditMemoLineRet As CreditMemoLineRet
                While dataReaderObject.Read
                    new_creditMemoLineRet = New CreditMemoLineRet
                    new_creditMemoLineRet.SetDataFromDB(dataReaderObject)
                    listedMemo.creditMemoLineRetList.Add(new_creditMemoLineRet)
                End While
                dataReaderObject.Close()


                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Counts come from the table entry named by gCurrentTableNameDB, not from TableNameDB.
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount

            'refresh can happen with all operations. Both for new records imported from QB (not existing in the DB) or update or delete
            ' We will treat refresh like a delete and assume that all records in the DB setup for Refresh are deleted and all records changed so far in QB in the DB will come with populate.
            'loops through every record in list to determine if it meets the requirements to be updated to QB. Add, update delete, or refresh
            For Each listedMemo In creditMemoListToUpd
                Try
                    'update global variables
                    gIDKEYUpdating = listedMemo.TxnID
                    gUserData = listedMemo.UserData
                    'runs deleterecords
                    If listedMemo.Operation = "delete" Then
                        DeleteRecords(listedMemo)
                    End If
                    'runs add record function
                    If listedMemo.Operation = "add" Then
                        'EXTERNAL FUNCTION: Add records to the QB. CreditMemo guid-FIFO 
                        AddRecords(listedMemo, linecounter)
                    End If

                    'runs Modrecords
                    If listedMemo.Operation = "update" Then
                        'EXTERNAL FUNCTION: Modify records in the QB. CreditMemo guid-FIFO
                        ModRecords(listedMemo, linecounter)

                    End If

                    ' Operation is compared as exact lowercase text. A record with any other value
                    ' is skipped but still uses up a line number.
                    If listedMemo.Operation = "refresh" Then
                        'EXTERNAL FUNCTION: replace records to the QB. CreditMemo
                        RefreshRecords(listedMemo)

                    End If
                    'line # incremented for every object looped thru
                    linecounter = linecounter + 1

                Catch ex As Exception
                    'line # incremented even after error
                    linecounter = linecounter + 1
                    ' A failing record is logged and the loop moves on. Continue For also skips
                    ' the cancel check for that record.
                    glog.LogEntry(gError, "Error Updating QuickBooks CreditMemo table. TxnID:" & listedMemo.TxnID & ". " & ex.Message, gMyName, False)
                    'EXTERNAL FUNCTION: error added to the writerrors table
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                'check for Cancel button event
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'updates reporttrace table indicating update is done
            TraceUpdateSave(TableNameQB)

            ' Returns True even when some records failed; those are recorded through NewError.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CreditMemo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False

        End Try
    End Function

End Class
