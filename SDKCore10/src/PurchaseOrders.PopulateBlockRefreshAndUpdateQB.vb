Imports System.Xml
Imports Enumerations

Partial Public Class PurchaseOrders

    'Note: TableNameQB and TableNameDB are used by DB and QB methods in SDKCore
    ' Table names can vary, and should be defined in the class, not in core.

    ''' <summary>
    ''' Runs the first iterator request, then one follow-up request per batch until the running
    ''' count reaches the total that QuickBooks reported. Returns False on cancel, when there is no
    ''' database connection, or on any exception. Batches already written are not removed here.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        '**************************************************************************************************************************************
        'Blocking Populate (without iterating. Loops through while block mode is true. Max requests are made, sent, and received and then the 
        ' next block begins) 
        '**************************************************************************************************************************************

        Try

            ' gRecordSent is reset here because the parse fills it for this run only.
            gRecordSent = 0
            '--------------------------------------------------------------------------------------------------------------------------------------
            'Start Querying, parsing, and populating loop
            '--------------------------------------------------------------------------------------------------------------------------------------
            mRecordCount = 0

            '--------------------------------------------------------------------------------------------------------------------------------------
            'Querying QuickBooks (Request and Response
            '--------------------------------------------------------------------------------------------------------------------------------------
            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                '=======================================================================================================================
                'Raise a cancel event, to notify ui we are no longer processing 
                '=======================================================================================================================
                RaiseEvent CancelEvent()
                ' Cancel is checked before each QuickBooks call and before each database write.
                ' Any batches already sent stay in the database.
                Return False
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            'Calling QuickBooks
            '-----------------------------------------------------------------------------------------------------------------------
            'Notes:
            ' This method gets a database record (tableName),
            ' builds the Request XML, then Send it to QB, and receives the Response (abstract method). 
            '(gGetIteratorCount is the amount of records to return per request. This is set in Initialize)
            ' (gIteratorID is set only on a call with Iterator = continue. Returned from
            ' rsXML. The request XMl is stored for print purposes
            GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, True, "")
            ' The True flag and empty ID start a new iterator. Later calls pass False and
            ' gIteratorID to continue it.
            RaiseEvent StatusEvent("QuickBooks Queried")
            'This is an example of allowing for Cancel during long procedures to give ui control to user
            'This method is a good place to put it, because a request/response has been sent/received
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            'Parsing response xml
            '-----------------------------------------------------------------------------------------------------------------------
            'Notes:
            'Calls the parse (abstract method), and populates gRecordSent with the record count returned.
            WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)

            '-----------------------------------------------------------------------------------------------------------------------
            'Sending response data to db
            '-----------------------------------------------------------------------------------------------------------------------
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                ' This is the last point at which cancelling leaves the tables untouched. The
                ' table reset below has not run yet.
                Return False
            End If
            'Are we starting with a fresh set of data (delete and repopulate) or appending?
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                ' Tables are rebuilt only in "del" mode, with create-from-scratch set, and when
                ' the table has no records. The parent table and both line tables are reset
                ' together so no line rows are left without a parent.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "purchaseorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                'First we need to get rid of all the current records in the table before we add any new
                DeleteRecordFromDB(TableNameDB, True)
                ' In "del" mode without create-from-scratch, the rows are emptied instead of
                ' rebuilding the tables. The parent is cleared first, then both line tables.
                DeleteRecordFromDB("purchaseorderlineret", True)
                DeleteRecordFromDB("purchaseorderlinegroupret", True)
            End If
            ' The connection is opened after the reset above and before any rows are sent. If it
            ' fails, the UI gets a cancel event and nothing from this response is written.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            'The response is sent to an abstract class that sends the data to the db
            SendResponseToDatabase(purchaseOrderList)

            'Some requests do not return all records, or all max records if there are more than the max. In those cases
            'further processing must be done to parse the remaining records ( Iterator="Continue" with an Iterator="true"
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            '---------------------------------------------------------------------------
            'Keep track of the retrieved records.
            '---------------------------------------------------------------------------
            mRecordCount += Integer.Parse(gRetCount)
            'Trace statement to update ui with record count				
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' The total is the first batch plus the remaining count QuickBooks reported. For
            ' example, 100 returned with 250 remaining gives 350, so with 100 per request three
            ' more requests follow (100, 100, 50). Integer.Parse throws on an empty or non-numeric
            ' count, which ends in the catch below.
            If mRecordCount >= gtotalRecord Then
                Return True
            End If


            ' Each pass adds that batch's gRetCount to mRecordCount. The loop ends when the count
            ' reaches the total fixed after the first response, or when a batch comes back empty.
            While Not (mRecordCount >= gtotalRecord)


                '--------------------------------------------------------------------------------------------------------------------------------------
                'Continue Querying, parsing,and populating loop
                '--------------------------------------------------------------------------------------------------------------------------------------

                purchaseOrderList = New List(Of PurchaseOrder)
                '--------------------------------------------------------------------------------------------------------------------------------------
                'Querying QuickBooks (Request and Response
                '--------------------------------------------------------------------------------------------------------------------------------------
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    '=======================================================================================================================
                    'Raise a cancel event, to notify ui we are no longer processing 
                    '=======================================================================================================================
                    RaiseEvent CancelEvent()
                    Return False
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                'Calling QuickBooks
                '-----------------------------------------------------------------------------------------------------------------------
                'Notes:
                ' This method gets a database record (tableName),
                ' builds the Request XML, then Send it to QB, and receives the Response (abstract method). 
                '(gGetIteratorCount is the amount of records to return per request. This is set in Initialize)
                ' (gIteratorID is set only on a call with Iterator = continue. Returned from
                ' rsXML. The request XMl is stored for print purposes
                GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                'This is an example of allowing for Cancel during long procedures to give ui control to user
                'This method is a good place to put it, because a request/response has been sent/received
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                '-----------------------------------------------------------------------------------------------------------------------
                'Parsing response xml
                '-----------------------------------------------------------------------------------------------------------------------
                'Notes:
                'Calls the parse (abstract method), and populates gRecordSent with the record count returned.
                mRecordCount += Integer.Parse(gRetCount)
                ' An empty batch ends the loop.
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If
                ' The list was recreated at the top of this pass, so only this batch is parsed and
                ' sent.
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)


                '-----------------------------------------------------------------------------------------------------------------------
                'Sending response data to db
                '-----------------------------------------------------------------------------------------------------------------------
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'The response is sent to an abstract class that sends the data to the db
                SendResponseToDatabase(purchaseOrderList)

                'Trace statement to update ui with record count				
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            '***************************************************************************************************************************
            'Complete Block Loop
            '***************************************************************************************************************************
            Return True


        Catch ex As Exception
            ' Parse failures, connection errors and QuickBooks errors all end here. They are
            ' logged to the log and the error table, and the populate reports False.
            glog.LogEntry(gError, "Error Populating Block PurchaseOrder  Table. " & ex.Message, gMyName, False)
            'ADD DATABASE ERROR TABLE
            NewError(TableNameQB, "Populating Block", ex.Message, "")
            'Return back false to Blocking Populate
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns True only when QuickBooks answered with status "0" and the changed orders were sent
    ''' to the database. Every other outcome returns False, including "nothing changed", and only
    ''' the log level tells them apart.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        '*******************************************************************************************************************************************************************
        'Purpose: Refreshes PurchaseOrder table information from QuickBooks.
        '********************************************************************************************************************************************************************
        Try
            glog.LogEntry(gInfo, "Refreshing PurchaseOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing PurchaseOrder Table.")
            gRecordSent = 0
            '----------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Querying QuickBooks
            '----------------------------------------------------------------------------------------------------------------------------------------------------------------
            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                '=======================================================================================================================
                'Raise a cancel event, to notify ui we are no longer processing 
                '=======================================================================================================================
                RaiseEvent CancelEvent()
                ' When gHandlesDeletedTxnFromQB is set, deleted-order handling runs before the
                ' refresh query. Orders removed in QuickBooks are purged first.
                Return False
            End If

            'Check for a full or limited refresh. If limited, handles deleted transactions and purges those records before refreshing. If not
            'limited all retrieved records from QB are refreshed and populated
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()


            '-----------------------------------------------------------------------------------------------------------------------
            'Calling QuickBooks
            '-----------------------------------------------------------------------------------------------------------------------
            'This method builds the Request XML, then Send it to QB, and receives the Response (abstract method). 
            ' The request XMl is stored for print purposes
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.PurchaseOrder)
            ' An empty gResponse means no reply was received. gStatusMessage then holds the
            ' reason, which is logged.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '`````````````````````````````````````````````````````````````````````````````````````````````````````````
            'Do not continue if there is no response data from QuickBooks
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If gResponse = "" Then
                glog.LogEntry(gError, "PurchaseOrder: " & gStatusMessage, gMyName, False)
                Return False
            End If
            '-----------------------------------------------------------------------------------------------------------------------
            'Parsing response xml
            '-----------------------------------------------------------------------------------------------------------------------
            GetAttributes(TableNameQB)
            'Check to see if the response and request match, and QB returned a good status code
            If gStatusCode = "-1" Then
                'QB_ERR 08-19-2016
                'The error was not printed
                glog.LogEntry(gError, "PurchaseOrder: " & gStatusMessage, gMyName, False)
                ' Status "-1" means the request and response did not match or QuickBooks reported
                ' an error.
                Return False
            ElseIf gStatusCode = "0" Then
                '------------------------------------------------------------------------------
                'Parse Data from the response 
                '' The Get Attributes method is abstract and declared by each class. 
                '(retList, Payroll, EstimateLine, Bundle, Group)
                'Returns gRecordSent as Integer- for the amount of parent records to be sent
                'FYI: In this case the response data from QuickBooks only contains the TxnID and EditSequence, 
                'so we know what records we have to update.
                TraceRefreshSave(TableNameQB)
                ' The response contains only the orders changed since the last populate or
                ' refresh.
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                '-----------------------------------------------------------------------------------------------------------------------
                'Update local copy of data despite
                '-----------------------------------------------------------------------------------------------------------------------
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Record set of parent records sent to DB
                gtotalRecord = purchaseOrderList.Count
                gRecordSent = 0
                'Check to TxnLineDetail List
                For Each itemDataExt As PurchaseOrder In purchaseOrderList
                    ' gTxnLineItemIDKEY is global and keeps growing across calls. The Contains
                    ' check keeps each ItemRef_ListID in it only once.
                    For Each itemDataExtLine As PurchaseOrderLineRet In itemDataExt.purchaseOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(itemDataExtLine.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(itemDataExtLine.ItemRef_ListID)
                        End If
                    Next
                Next
                ' testItem only gathers the stored line rows of every refreshed order. It is never
                ' sent to the database.
                Dim testItem As New PurchaseOrder
                'Update local copy of data with line level data.
                'Iterate through all records in list for update of detail/line level data
                For Each itemDataExt As PurchaseOrder In purchaseOrderList
                    'Get all data of line level data from database.Taking Purchase Order list from parent records and 
                    'adding the line level data to each parent record
                    dataReaderObject = GetDataRecordsByTableChildName("purchaseorderlineret", itemDataExt.TxnID)
                    ' Reading the stored lines adds the item IDs the orders referenced before this
                    ' refresh, as well as the new ones from the response above.
                    While dataReaderObject.Read
                        Dim purchaseOrderLineRet As New PurchaseOrderLineRet
                        purchaseOrderLineRet.SetDataFromDB(dataReaderObject)
                        testItem.purchaseOrderLineRetList.Add(purchaseOrderLineRet)
                    End While
                    ' dataReaderObject is one shared reader, so it must be closed before the next
                    ' order's query reuses it.
                    dataReaderObject.Close()
                Next
                For Each itemDataExtLine As PurchaseOrderLineRet In testItem.purchaseOrderLineRetList
                    If Not gTxnLineItemIDKEY.Contains(itemDataExtLine.ItemRef_ListID) Then
                        gTxnLineItemIDKEY.Add(itemDataExtLine.ItemRef_ListID)
                    End If
                Next
                '-----------------------------------------------------------------------------------------------------------------------
                'Sending response from local database and db generic methods
                '-----------------------------------------------------------------------------------------------------------------------
                'Updating db table information
                SendResponseToDatabase(purchaseOrderList)

                'Return true as processed and updated table in db.
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' "No matching object" is logged as information, not as an error. The refresh
                ' still returns False because nothing was written.
                glog.LogEntry(gInfo, "PurchaseOrder table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "PurchaseOrder table. A query request did not find a matching object in QuickBooks" Then
                ' This variant of the message already names the table, so it is logged as it
                ' stands.
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing PurchaseOrder table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PurchaseOrder table. " & ex.Message, gMyName, False)
            'ADD DATABASE ERROR TABLE
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            ' Any exception is recorded in both the log and the error table before returning
            ' False.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Exceptions are logged and swallowed here, so RefreshFromQB goes on with the refresh even if
    ''' deleted handling fails. A status other than "0" skips all of the work below.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        '------------------------------------------------------------------------------------------
        'Purpose: Gets deleted TxnID,  deletes, or sends to the db
        '------------------------------------------------------------------------------------------

        Try

            '*************************************************************************************************************
            ' This does a TxnDeletedQuery to get all TxnID that have been deleted
            ' from QuickBooks
            ' The TxnID's are added to PurchaseOrder.TxnDeletedRetList
            '*************************************************************************************************************
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.PurchaseOrder)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                'Response successfully retrieved, so we parse the TxnDeletedRet List
                WalkTxnDeletedRetQueryRs()
                '*****************************************************************************************************************************************************
                'This call gets the current database records from SDKCode database table 'TxnDeleted' for purchaseOrder table. 
                'Reads until we get all records. We create a temp list to get the TxnID's. If this is a new request for records (no TxnID is in current database)
                'then no records will be returned and we go on to the next table and so forth.
                '*****************************************************************************************************************************************************
                Dim tempTxnDeletedRetList As New List(Of TxnDeletedRet)
                ' These are the deletions already stored by earlier runs. On a first run the table
                ' is empty, so every ID QuickBooks reports counts as new.
                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    Dim item As New TxnDeletedRet
                    item.SetDataFromDB(dataReaderObject)
                    tempTxnDeletedRetList.Add(item)
                End While
                dataReaderObject.Close()

                '*****************************************************************************************************************************************************
                'Compare database and QB TxnID 'values and if all are the same, set the flag to indicate a full refresh vs just for the deleted records is not needed.
                '*****************************************************************************************************************************************************
                Dim txnIDDeletedToRefresh As New List(Of String)
                ' Keeps the TxnIDs that QuickBooks reports as deleted but that are not yet in the
                ' txndeleted table. For example, QuickBooks reports A, B, C and the table holds A,
                ' so B and C are kept.
                For Each txnIDKEY As TxnDeletedRet In gTxnDeletedRetList
                    Dim matched As Boolean = False
                    For Each item As TxnDeletedRet In tempTxnDeletedRetList
                        If txnIDKEY.TxnID = item.TxnID Then
                            matched = True
                            Exit For
                        End If
                    Next
                    If Not matched Then
                        txnIDDeletedToRefresh.Add(txnIDKEY.TxnID)
                    End If
                Next
                '*****************************************************************************************************************************************************
                'Create a collection class instance to store the tempPurchaseOrder objects, no need to declare a new collection class because the variable
                ' is just temporary in scope to this method. In SDKCore, the purchaseOrderList is used for parsing and populating the database. We have to keep it
                ' separate from what has been retrieved and needs to be removed from the db.
                '*****************************************************************************************************************************************************
                Dim tempPurchaseOrderList As New List(Of PurchaseOrder)
                For Each txnIDKEY As String In txnIDDeletedToRefresh
                    '------------------------------------------------------------------------------------------------------------------------------------------
                    'Query the database for child table records that had a parent record deleted.
                    '------------------------------------------------------------------------------------------------------------------------------------------
                    Dim item As New PurchaseOrder
                    ' The line rows of newly deleted orders are read before the deletes below
                    ' remove them. That way their item IDs still reach gTxnLineItemIDKEY.
                    dataReaderObject = GetDataRecordsByTableChildName("purchaseorderlineret", txnIDKEY)
                    While dataReaderObject.Read
                        Dim purchaseOrderLineRet As New PurchaseOrderLineRet
                        purchaseOrderLineRet.SetDataFromDB(dataReaderObject)
                        item.purchaseOrderLineRetList.Add(purchaseOrderLineRet)
                    End While
                    dataReaderObject.Close()
                    ' Only the lines are filled in on these orders. The header fields are left at
                    ' their defaults.
                    tempPurchaseOrderList.Add(item)
                Next
                '*****************************************************************************************************************************************************
                'Create a list for line level items from the temp parent table list for the Purchase Order list parent and line level items.
                '*****************************************************************************************************************************************************
                For Each item As PurchaseOrder In tempPurchaseOrderList
                    For Each itemLine As PurchaseOrderLineRet In item.purchaseOrderLineRetList
                        If Not gTxnLineItemIDKEY.Contains(itemLine.ItemRef_ListID) Then
                            gTxnLineItemIDKEY.Add(itemLine.ItemRef_ListID)
                        End If
                    Next
                Next

                '*****************************************************************************************************************************************************
                'This is for the gSendDeletedRecordsToDatabase flag. Populates the db table 'txndeleted' with all parent TxnID's that have 
                'been deleted from QuickBooks.
                '*****************************************************************************************************************************************************
                'Two properties set in Initialize allow the user to either send the deleted records to the SDKCore SDK database
                'and/or also delete them from the current table being worked on. This allows the SDK to behave both as a complete
                'copy of the QuickBooks data and a real time copy. 
                '*****************************************************************************************************************************************************
                'Loop through all the TxnID's and delete relevant records from the database
                If gDeleteDeletedRecordsFromDatabase Then
                    ' The deletion is logged only when success is True after both deletes.
                    Dim success As Boolean = True
                    ' Deletion covers every TxnID that QuickBooks reported, not only those new to
                    ' the txndeleted table.
                    For Each tempTxnDeleted As TxnDeletedRet In gTxnDeletedRetList
                        'Purpose: Delete records from the child tables that have been marked as deleted from QuickBooks
                        DeleteChildRecordFromDB("linkedtxnret", tempTxnDeleted.TxnID)
                        DeleteChildRecordFromDB("purchaseorderlineret", tempTxnDeleted.TxnID)
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", tempTxnDeleted.TxnID)
                        'Deletes the record and sets the success as a true and false. If false, writes an error
                        DeleteTxnRecordFromDB(TableNameDB, tempTxnDeleted.TxnID, success)
                        ' The same TxnID is also removed from the "transaction" table.
                        DeleteTxnRecordFromDB("transaction", tempTxnDeleted.TxnID, success)
                        'Keep logs that DeleteTxnRecordFromDB was successful
                        If success Then
                            glog.LogEntry(gInfo, CStr(tempTxnDeleted.PrintData), "TxnDeleted", False)
                        End If
                    Next
                End If
                ' This is independent of the delete flag above. Either one, both or neither may be
                ' set, so the database can keep deleted orders, drop them, or record them in
                ' txndeleted.
                If gSendDeletedRecordsToDatabase Then
                    '--------------------------------------------------------------------
                    'Send TxnDeleted records table to database
                    '-------------------------------------------------------------------
                    For Each deletedRec As TxnDeletedRet In gTxnDeletedRetList
                        ' Each deleted record is sent on its own, one call per TxnID.
                        SendTxnDeletedRecordsToDatabase(deletedRec)
                    Next
                End If
            End If

        Catch ex As Exception
            ' The error is recorded but not rethrown, so the caller cannot tell that deleted
            ' handling failed.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB PurchaseOrder table. " & ex.Message, gMyName, False)
            'ADD DATABASE ERROR TABLE
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Collects local orders marked to refresh, update, add or delete, and sends each one to
    ''' QuickBooks. Returns True once all have been tried, even if some failed. Failures go to the
    ''' log and the error table.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        '**********************************************************************************************************************************************************************************
        'Purpose: Updates QuickBooks with changes to PurchaseOrder table from the database
        '***************************************************************************************************************************************************************************
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. PurchaseOrder table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. PurchaseOrder table.")
            '--------------------------------------------------------------------------------------------------------------------------------------------------------
            'Set default values
            '-------------------------------------------------------------------------------------------------------------------------------------------------------
            gRecordSent = 0
            ' i numbers the QbEntry for each record. It advances once per record, including
            ' records that fail or have an unknown operation.
            Dim i As Integer = 1 'Storeflag to counter our qbEntries
            ' The request and response lists are reset for each run, so they hold only this run's
            ' XML.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))
            '----------------------------------------------------------------------------------------------------------------------------------------------------------
            'Collection class instance for records to process
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            purchaseOrderListToUpd = New List(Of PurchaseOrder)
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            'Get data from db. Populates collection class instance purchaseOrderListToUpd
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            'Notes:
            'Pass the table name, and get back a DataReader (connection object to db record)
            'Pass the DataReader to the SetDataFromDB method of one instance of PurchaseOrder class
            'Add that object to the purchaseOrderListToUpd Collection
            'Continue until the DataReader returns no more records.
            'FYI: Collection class instances are used (not a single class instance) because multiple records can be sent to QuickBooks at one time.
            '(Max values are assigned in initialize)
            'Get modified data to update QuickBooks (Update)
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Get data from up to 4 separate methods. Records to be refreshed, updated, added, or deleted

            'Refresh
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' A getter may return Nothing, in which case that group is skipped. The groups are
            ' appended in the order refresh, update, add, delete, and the records are processed in
            ' that order.
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim item As New PurchaseOrder
                    item.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(item)
                End While
                dataReaderObject.Close()
            End If
            'Update
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim item As New PurchaseOrder
                    item.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(item)
                End While
                dataReaderObject.Close()
            End If
            'Add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim item As New PurchaseOrder
                    item.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(item)
                End While
                dataReaderObject.Close()
            End If
            'Delete
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim item As New PurchaseOrder
                    item.SetDataFromDB(dataReaderObject)
                    purchaseOrderListToUpd.Add(item)
                End While
                dataReaderObject.Close()
            End If

            '`````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````
            'Check to see if we need to cancel
            'We are using a multi threaded sub routine here so we need to catch any cancel. 
            '```````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````````
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Pick up line level data for records from database.
            For Each item As PurchaseOrder In purchaseOrderListToUpd
                ' Lines are attached to every collected order, whatever its operation, before any
                ' request is built.
                dataReaderObject = GetDataRecordsByTableChildName("purchaseorderlineret", item.TxnID)
                While dataReaderObject.Read
                    Dim purchaseOrderLineRet As New PurchaseOrderLineRet
                    purchaseOrderLineRet.SetDataFromDB(dataReaderObject)
                    item.purchaseOrderLineRetList.Add(purchaseOrderLineRet)
                End While
                dataReaderObject.Close()
                'Kill multi threaded call if we need to
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            'Create our Request XML. Iterate through purchaseOrderListToUpd to find what qbEntries to add our requests for. 
            'We do the multiple request here. So theoretically we can send many qbEntries in one requestXML.
            '------------------------------------------------------------------------------------------------------------------------------------------------------------
            GlobalVariable.gRecordDeleteCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).DeleteCount
            ' These counts, like the delete count, come from the table entry for
            ' gCurrentTableNameDB, not TableNameDB. The caller must set that global to this table
            ' first.
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).InsertCount
            GlobalVariable.gRecordUpdateCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).UpdateCount
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB(GlobalVariable.gCurrentTableNameDB).RefreshCount
            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Tested now we don't need the line items for the purchase order to refresh if the purchase order has mulitple QbEntry tages to handle the amounts of line items.
            'Updated:05-18-2019
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------------
            For Each pays As PurchaseOrder In purchaseOrderListToUpd
                Try
                    ' These globals are set before the operation runs, so the called methods and
                    ' the error handler below see the current order.
                    gIDKEYUpdating = pays.TxnID
                    gUserData = pays.UserData
                    'Operations are: "add", "delete", "update", "refresh"
                    'Create record for each operation
                    If pays.Operation = "delete" Then
                        ' Operation names are compared exactly as stored. A value matching none of
                        ' the four sends nothing.
                        DeleteRecords(pays)
                    End If
                    If pays.Operation = "add" Then
                        AddRecords(pays, i) 'Returns gRecordSent amount
                    End If
                    If pays.Operation = "update" Then
                        ModRecords(pays, i) 'Returns gRecordSent amount
                    End If
                    If pays.Operation = "refresh" Then
                        RefreshRecords(pays)
                    End If
                    'Increment counter for next QbEntry created
                    i = i + 1
                Catch ex As Exception
                    ' An error on one order is logged with its TxnID and skipped, and the rest are
                    ' still processed. i still advances so later entries keep their numbers.
                    i = i + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PurchaseOrder table. TxnID:" & pays.TxnID & ". " & ex.Message, gMyName, False)
                    'ADD DATABASE ERROR TABLE
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                '*************************************************************************************************
                'This is an example of allowing for Cancel during long procedures to give ui control to user
                'This method is a good place to put it, because a request/response has been sent/received
                'Within the ... loop.   
                'We check if cancel (user has clicked cancel on ui screen), if true then cancel and jump out of sub.
                '***************************************************************************************************
                'QB_ERR 09-15-2015
                If gCancel Then
                    ' Cancel is checked only after each order has finished. An order already sent
                    ' to QuickBooks is not rolled back.
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Logging and updating the trace file output
            TraceUpdateSave(TableNameQB)

            ' True here means every order was attempted, not that all of them succeeded.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PurchaseOrder table. " & ex.Message, gMyName, False)
            'ADD DATABASE ERROR TABLE
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
End Class
