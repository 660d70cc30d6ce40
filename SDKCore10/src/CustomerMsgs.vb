' Synchronizes the CustomerMsg list between QuickBooks and a local relational database, in both
' directions. Populate and RefreshFromQB query QuickBooks and parse each CustomerMsgRet node into
' a CustomerMsg in customerMsgList. SendResponseToDatabase then writes that list with an Access,
' SQL Server, MySQL or Oracle upsert routine chosen by DbType. UpdateQB goes the other way: it
' reads rows marked for refresh, add or delete into customerMsgListToUpd and sends QuickBooks one
' request per row. All steps share module-level globals such as gResponse, gStatusCode,
' gStatusMessage, gCancel and the record counters, so after each QuickBooks call the status reader
' must run before those globals are read.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Holds no connection of its own. Database work goes through shared connection and command
''' objects, and progress is reported through the three events below so a caller can follow a run
''' and see where it stopped.
''' </summary>
Public Class CustomerMsgs

    ''' <summary>
    ''' Working set of records parsed from the latest QuickBooks response. Populate, RefreshFromQB,
    ''' RefreshRecords and AddRecords each replace it with a new list before walking a response, and
    ''' the four populate routines read it, so it reflects only the most recent parse.
    ''' </summary>
    Public customerMsgList As New List(Of CustomerMsg) 'Record instance count.
    ''' <summary>
    ''' Queue built by UpdateQB from database rows to push to QuickBooks. It holds refresh rows
    ''' first, then add rows, then delete rows, and it is rebuilt at the start of every UpdateQB
    ''' call.
    ''' </summary>
    Public customerMsgListToUpd As New List(Of CustomerMsg) 'Record instance count.

    'QB Major version dependable table properties:
    'Available tables may vary among Qb versions
    'Used to validate user's selection. Exposed as ReadOnly.
    Public Const TableNameQB As String = "CustomerMsg"
    ''' <summary>
    ''' Lower-case name used in every SQL statement and database helper call, while TableNameQB
    ''' names the QuickBooks request and the response elements.
    ''' </summary>
    Public Const TableNameDB As String = "customermsg"
    Public Const EnumTableName As Enumerations.qbTableName = qbTableName.CustomerMessage
    ''' <summary>
    ''' Capability flags for validating the user's selection. UpdateAllows is False, and UpdateQB in
    ''' this class dispatches only the add, refresh and delete operation values.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    'CustomerMsg Events
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Reports progress as a count against a total: gRecordSent against gtotalRecord while writing
    ''' to the database, gRecordAdded against gRecordAddCount while adding, and gRecordDeleted
    ''' against gRecordDeleteCount while deleting in QuickBooks.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time a checkpoint sees gCancel set. The public methods then return False and the
    ''' private subs return early, so listeners should treat it as the run stopping part way
    ''' through.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Full load from QuickBooks into the database. The order is: count query, data query, status
    ''' read, trace save, parse, optional table reset, open connection, write. Returns True after
    ''' the write and also when QuickBooks reports no match or any other non-zero status, which are
    ''' only logged as warnings. Returns False on cancel, an empty response, a failed connection or
    ''' an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating CustomerMsg Table.", gMyName)
            RaiseEvent StatusEvent("Populating CustomerMsg Table.") 'Status Event here

            'Reset global counter
            gRecordSent = 0

            ' Starts each populate with an empty list so records from an earlier run are not
            ' written a second time.
            customerMsgList = New List(Of CustomerMsg) 'Record instance count.

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is checked between the long steps rather than inside them, so a cancel
            ' takes effect at the next checkpoint.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Sets gRetCount. The string "0" means QuickBooks reported no records, and the method
            ' then skips to the empty-table checks at the end.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.CustomerMessage)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query. The reply is left in gResponse and the status text in
                ' gStatusMessage for the checks that follow.
                SendRequestToQB(TableNameQB, qbTableName.CustomerMessage)

                RaiseEvent StatusEvent("QuickBooks Queried") 'Status Event here
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty gResponse means there is no reply to parse, so the status message is
                ' the only detail logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerMsg: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the response status into the shared status globals. A gStatusCode of "0"
                ' is taken as success below, and any other code falls through to the message
                ' checks after the If blocks.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    'Only at this point you can start saving the trace
                    'TraceList file must exist otherwise, Trace list file wasn't created
                    TracePopulateSave(TableNameQB)
                    'Walk each instance record in query response
                    WalkCustomerMsgQueryRs(customerMsgList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the denominator of RecordEvent during the write. For
                    ' example, 25 parsed records give events 1/25 through 25/25.
                    gtotalRecord = customerMsgList.Count
                    gRecordSent = 0

                    'Apply Delete existing DB table records or DROP/CREATE TABLE to start with a clean table 
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        'Create DB schema
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        'Delete existing DB table records
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' Opened only after the table has been created or emptied. If no connection
                    ' can be opened, the write is abandoned with a CancelEvent and False.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating CustomerMsg Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Save data to db
                    SendResponseToDatabase()

                    ' True here only means the write ran. Failures on single records inside
                    ' SendResponseToDatabase are logged and do not change the result.
                    Return True
                End If
            End If

            'Empty table. Nothing to populate.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This exact status text is treated as an empty table, not an error, and still
                ' counts as success.
                glog.LogEntry(gWarning, "CustomerMsg is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return True
            End If

            ' Any other non-success status is only logged as a warning, and Populate still returns
            ' True.
            glog.LogEntry(gWarning, "Could not populate CustomerMsg Table. " & gStatusMessage, gMyName)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating CustomerMsg  Table. " & ex.Message, gMyName)
            ' Exceptions are logged and also recorded through NewError under the table name, then
            ' reported as False.
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental counterpart of Populate. It first applies QuickBooks deletions, then queries
    ''' with the refresh variant of the request and upserts what comes back. It does not reset the
    ''' table or call OpenDatabaseConnection. Unlike Populate, every path that does not write
    ''' records, including the no-match status, returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CustomerMsg Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing CustomerMsg Table.") 'Status Event here

            'Reset global counter
            gRecordSent = 0

            customerMsgList = New List(Of CustomerMsg) 'Record instance count.

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Do first. Otherwise, refresh duplicates.
            HandlesDeletedListFromQB()

            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.CustomerMessage)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The refresh variant is used here instead of SendRequestToQB. The no-match status
                ' checked at the end is read as nothing having changed since the last run.
                SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.CustomerMessage)

                RaiseEvent StatusEvent("QuickBooks Queried") 'Status Event here
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerMsg: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    'Only at this point you can start saving the trace
                    'TraceList file must exist otherwise, Trace list file wasn't created
                    TraceRefreshSave(TableNameQB)
                    'Walk each instance record in query response
                    WalkCustomerMsgQueryRs(customerMsgList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Same counter reset as in Populate, so RecordEvent counts restart from 1 for
                    ' this write.
                    gtotalRecord = customerMsgList.Count
                    gRecordSent = 0

                    'Save data to db
                    SendResponseToDatabase()

                    Return True
                End If
            End If

            'Empty table. Nothing to populate.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' In refresh mode the no-match status is logged as information, not as an error,
                ' but the method still returns False.
                glog.LogEntry(gInfo, "CustomerMsg table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            ' Also accepts the no-match message prefixed with the table name, which is logged
            ' unchanged.
            If gStatusMessage = "CustomerMsg table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            ' Any other status is logged as an error.
            glog.LogEntry(gError, "Error Refreshing CustomerMsg table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CustomerMsg table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Asks QuickBooks for CustomerMsg entries deleted there and mirrors them locally. With
    ''' gDeleteDeletedRecordsFromDatabase set, each ListID is removed from customermsg. With
    ''' gSendDeletedRecordsToDatabase set, each deleted entry is written out by
    ''' SendListDeletedRecordsToDatabase. Both flags can act on the same list. Failures are logged
    ''' and swallowed, so RefreshFromQB continues either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            'Query QB for the deleted list records.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.CustomerMessage)
            ' Uses the deleted-list variant of the status reader, whose gStatusCode is checked
            ' immediately after.
            GetAttributesListDeleted()

            If gStatusCode = "0" Then
                ' Fills the shared gListDeletedRetList, which both loops below read.
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' success is handed to DeleteListRecordFromDB with each ListID and checked
                    ' after the call. It decides whether that entry's PrintData text goes to the
                    ' log under the ListDeleted source.
                    Dim success As Boolean = True
                    For Each t As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, t.ListID, success)
                        If success Then glog.LogEntry(gInfo, t.PrintData(), "ListDeleted")
                    Next
                End If

                'Iterate through each deleted record and send it to the database
                If gSendDeletedRecordsToDatabase Then
                    For Each t As ListDeletedRet In gListDeletedRetList
                        ' Each deleted entry is sent whether or not it was also removed from the
                        ' table in the loop above.
                        SendListDeletedRecordsToDatabase(t)
                    Next
                End If
            End If
        Catch Ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB CustomerMsg table. " & Ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", Ex.Message, "")
            Return 
        End Try
    
    End Sub

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. It gathers refresh, add and delete rows into
    ''' one queue and takes the expected counts for progress events from gTableList. For each row it
    ''' sets gIDKEYUpdating and gUserData, then dispatches on the Operation value. An exception on
    ''' one row is logged, the request ID still advances and the loop moves on; a cancel between
    ''' rows returns False. Add and delete attempts collect their request and response XML in
    ''' gRequestXmlList and gResponseXmlList, keyed by ListID, before TraceUpdateSave runs at the
    ''' end.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CustomerMsg table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. CustomerMsg table.") 'Status Event here

            'Reset global counter
            gRecordSent = 0

            Dim dr As CustomerMsg
            Dim drToUpd As CustomerMsg
            Dim reqID As Integer

            ' reqID numbers the queue from 1 and is passed only to AddRecords for the request
            ' header. It increments for every row, including failures and non-add rows, so an ID
            ' matches a queue position. For example, the third queued row gets ID 3 whether or not
            ' it is an add.
            reqID = 1

            ' Both trace lists are recreated on each run so they hold only this run's request and
            ' response pairs.
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()
            customerMsgListToUpd = New List(Of CustomerMsg)

            'Get records to refresh
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)

            ' A Nothing reader means no rows for that operation. Each reader is closed before the
            ' next query because dataReaderObject is reused for all three queries.
            If Not (dataReaderObject Is Nothing) Then
                'Walk dataReaderObject and build list of class objects.
                While dataReaderObject.Read()
                    ' The Operation, ListID and UserData values read in the dispatch loop come
                    ' from these objects as filled by SetDataFromDB.
                    drToUpd = New CustomerMsg
                    drToUpd.SetDataFromDB(dataReaderObject)
                    customerMsgListToUpd.Add(drToUpd)
                End While
                'close the dataReader object before exit.
                dataReaderObject.Close()
            End If

            'Get data records to add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    dr = New CustomerMsg
                    dr.SetDataFromDB(dataReaderObject)
                    customerMsgListToUpd.Add(dr)
                End While
                'close the dataReader object before exit.
                dataReaderObject.Close()
            End If

            'Get delete records
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    dr = New CustomerMsg
                    dr.SetDataFromDB(dataReaderObject)
                    customerMsgListToUpd.Add(dr)
                End While
                'close the dataReader object before exit.
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried") 'Status Event here
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get a count of all records to add. Assign value for validation
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            'Iterate through each instance record from db and sends a request to QB based on it's field update_sqlaction value (add, refresh, delete)
            For Each t1 In customerMsgListToUpd
                Try
                    'Set a global update class with current IDKEY
                    gIDKEYUpdating = t1.ListID
                    ' RefreshRecords reads gIDKEYUpdating for its QuickBooks lookup, and the add
                    ' and refresh paths copy gUserData onto the record they write back, so both
                    ' must be set before dispatch.
                    gUserData = t1.UserData
                    ' The three checks are separate Ifs on exact lower-case strings. Any other
                    ' Operation value does nothing but still uses up a request ID.
                    If t1.Operation = "delete" Then
                        'Delete ListID from QuickBooks and database
                        DeleteRecords(t1)
                    End If
                    If t1.Operation = "add" Then
                        'Add ListID in QuickBooks and update db with data returned from QuickBooks.
                        AddRecords(t1, reqID)
                    End If
                    If t1.Operation = "refresh" Then
                        'Search QuickBooks for the ListID and update db record.
                        RefreshRecords(t1)
                    End If
                    reqID = reqID + 1
                Catch ex As Exception
                    ' reqID advances on failure too, so later rows keep the IDs they would have
                    ' had without the error.
                    reqID = reqID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CustomerMsg table. ListID:" & t1.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each row, so the row in progress always finishes first.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Trace save after successfully updated.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CustomerMsg table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads one record again from QuickBooks by the ListID in gIDKEYUpdating and upserts it into
    ''' the database, keeping the UserData from the database row. On success it sets the row's
    ''' operation field to "Refreshed". On an error status or an empty response it logs and records
    ''' the error and leaves the row as it was. The parameter is used only for the ListID in the
    ''' exception log.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempCustomerMsg As CustomerMsg)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' Looks up the single record whose ListID is in gIDKEYUpdating, which UpdateQB set
            ' before the call.
            SendRequestToQB_ListID(TableNameQB, qbTableName.CustomerMessage, gIDKEYUpdating)

            GetAttributes(TableNameQB)

            'We neet to refresh db record.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                ' Replaces the shared list so SendResponseToDatabase writes only this one record.
                customerMsgList = New List(Of CustomerMsg)

                ' The reply is passed in explicitly and parsed as a query response, because this
                ' is a lookup, not an add.
                WalkCustomerMsgQueryRs(customerMsgList, gResponse)

                ' The parsed record has no UserData, since WalkCustomerMsgRet never sets it, so
                ' the database value is copied over. First throws if the reply held no
                ' CustomerMsgRet, and that lands in the Catch below.
                customerMsgList.First().UserData = gUserData

                SendResponseToDatabase()

                ' Throughout this class gOperationResult is set immediately before each
                ' SetOperationFieldListID call.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, customerMsgList.First().ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")

            Else
                ' The no-match case gets an extra warning, but it still falls through to the error
                ' log and NewError below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    'It doesn't exist.
                    glog.LogEntry(gWarning, "CustomerMsg is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                End If
                'We ran into an Error. Log and Return
                glog.LogEntry(gError, "Error Refreshing database CustomerMsg Table. " & gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Deletes one ListID from QuickBooks and, when gRefreshDatabase is set, from the local table
    ''' as well. In trial mode it only logs a warning and returns. The request and response XML are
    ''' recorded for the trace whether or not the delete succeeds. gRecordDeleted and RecordEvent
    ''' advance only on status "0".
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempCustomerMsg As CustomerMsg)
        Try

            'Check if this feature is enabled.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Return
            End If

            'Delete the record from QuickBooks.
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The outcome is read from gStatusCode, gStatusMessage, gResponse and gResponseQBError
            ' as this call leaves them.
            DeleteListRecordFromQB(_tempCustomerMsg.ListID, TableNameQB)

            'Record request and response for delete records from QB task feature just like refresh and add tasks features do. Need them on the logs.
            gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest()))
            ' The stored response is gResponse followed by gResponseQBError, so any QuickBooks
            ' error text stays with the reply in the trace.
            gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gResponse & gResponseQBError))

            ' Progress is gRecordDeleted out of gRecordDeleteCount. For example, the second
            ' successful delete of five queued raises RecordEvent(2, 5); failed deletes do not
            ' advance the count.
            If gStatusCode = "0" Then
                gRecordDeleted += 1 'Increment global counter
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCustomerMsg.ListID, gMyName)


                'If we are refreshing data base records, we need to remove deleted record from local database.
                If gRefreshDatabase = True Then
                    ' The local row is removed only after QuickBooks reports success, so a failed
                    ' QuickBooks delete leaves the local row in place.
                    DeleteListRecordFromDB(TableNameDB, _tempCustomerMsg.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCustomerMsg.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without gRefreshDatabase the local row is kept and only QuickBooks changes.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CustomerMsg. Record: " & _tempCustomerMsg.ListID & ". " & gStatusMessage, gMyName)

                ' The operation field is set to "Error" only when gSetOperationFieldToResult is
                ' on; NewError records the failure either way.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Builds and sends one add request for a database row, using _requestID as its request ID. The
    ''' steps are: validation, table header, the record's own XML body, footer, send, then
    ''' GetAttributesFromAddRs to read the outcome. Apart from exceptions, every path stores a
    ''' request and response pair in the trace lists. The row's operation field becomes "Added" or
    ''' "Error", in some branches only when gSetOperationFieldToResult is on. With gRefreshDatabase
    ''' set, a successful add replaces the local row with the record parsed from the add response.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempCustomerMsg As CustomerMsg, ByVal _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            'We build the xml node instance by instance so it is 
            'easier to validate and troubleshoot.
            'So, in this function we will do the extra work of creating 1 instance node at time.

            'Check if we can add the record. Exact info of what needs to be added has
            'to be setup in the class customermsg.
            Dim err As String
            err = ""

            ' An empty string from CheckBeforeSend_AddRq means the row passed validation. Any
            ' other text is the reason it failed and is carried into the trace and error records.
            err = _tempCustomerMsg.CheckBeforeSend_AddRq()

            If err = "" Then
                'We are ready to add. We can send the request to QuickBooks.

                'This function builds the wrapper for the Add request to QuickBooks
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'This function builds each record added. Objects from each table. customerList, itemlist etc.
                'The idea is to build one instance at a time and then call the subsequential functions to build each elements.
                err = _tempCustomerMsg.BuildXml_AddRq()
                ' BuildXml_AddRq follows the same convention: an empty string means the body was
                ' built, and anything else is an error message.
                If err = "" Then

                    'Close wrapper
                    BuildXmlTableFooterAddRq(TableNameQB)

                    'Send request to QuickBooks
                    gResponse = gXmlBuilder.NewSendRequest()

                    'This function returns the status of the request when added to QuickBooks.
                    GetAttributesFromAddRs(TableNameQB)


                    'Check if we have errors when adding
                    If gResponseQBError <> "" Then
                        ' A non-empty gResponseQBError forces "Error" whatever the severity says;
                        ' otherwise the severity text itself becomes the result.
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    'Record request and response for the add task (record it on log)
                    gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest()))
                    ' Recorded before the success check, so both successful and failed QuickBooks
                    ' replies appear in the trace.
                    gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gResponse & gResponseQBError))

                    ' The counter goes up only for a successful add, and RecordEvent is raised
                    ' with that count against gRecordAddCount.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1 'Increment global counter               
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        'After the record has been successfully added to QuickBooks, get the response and populate or refresh local db record

                        'A delete followed by add will fail because when quickbooks returns response data in add request mode
                        'it doesn't resend all associated records... Therefore, the refresh will never work because the local db table link
                        'was erased by the delete. Therefore, Always perform a delete if record exist followed by an add to refresh a record on the local db.

                        'WORKAROUND
                        'First delete record if in exist in the local db.
                        If gRefreshDatabase = True Then
                            ' The local row is removed before the response is written. The
                            ' existence count in the populate routine then finds no row, and the
                            ' record goes down the INSERT path.
                            DeleteListRecordFromDB(TableNameDB, _tempCustomerMsg.ListID)

                            customerMsgList = New List(Of CustomerMsg)
                            ' True selects CustomerMsgAddRs as the response element instead of
                            ' CustomerMsgQueryRs.
                            WalkCustomerMsgQueryRs(customerMsgList, gResponse, True)

                            '***NOTE: ONE IMPORTANT NOTE IS THAT IF THE DESIGN IS TO ADD THE id_key RETURNED BY addrq 
                            '***AT LIST ONE FIELD NEED TO BE PASSED OTHER THAN THE LISTID = "", OTHERWISE NULL OR "" VALUE
                            '***WILL BE CONSIDER BLANK AND IT WILL NO BE SAVED TO THE DATABASE. SO IF IN THE DESIGN YOU ARE ONLY
                            '***ADDING A ROW WITH ONLY A LISTID A BLANK FILED OR SOME OTHER FIELD HAS TO BE FILLED.
                            '***FAILING TO DO SO, THE ROW WON;T BE SAVED. THIS IS ALL DEPENDING OF HOW IT IS DESIGN THE DB BY THE DEVELOPER.

                            customerMsgList.First().UserData = gUserData
                            SendResponseToDatabase()
                            ' The "Added" mark uses the ListID parsed from the response rather
                            ' than the one read from the database row.
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, customerMsgList.First().ListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            'Update operation field.
                            If gSetOperationFieldToResult Then
                                gOperationResult = "Added"
                                ' Without a local refresh, the operation field is updated by the
                                ' ListID from the database row.
                                SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                            End If
                        End If

                    Else
                        'We ran into an error when adding. Log
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: CustomerMsg. " & gStatusMessage, gMyName)
                        ' A failed send always marks the operation field, unlike the validation
                        ' failure below, which depends on gSetOperationFieldToResult.
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)

                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                    End If
                Else
                    'The body could not be built; BuildXml_AddRq has logged and recorded the error.
                    gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest()))
                    ' The request side is whatever gXmlBuilder returns at this point, paired with
                    ' the build error instead of a QuickBooks reply.
                    gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, err))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                'We have errors from parsing. Log we need to return

                'Record request and response for the add task (record it on log)
                gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest()))
                ' No body was built on this path, so the request side of the pair is whatever
                ' gXmlBuilder returns at this point.
                gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, err))

                glog.LogEntry(gError, "CustomerMsg table. ListID: " & _tempCustomerMsg.ListID & ". Error . " & err, gMyName)

                'Update operation field.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                End If
                NewError(TableNameQB, "AddRecords", err, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")

                Return

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Azure uses the SQL Server path. Any other DbType writes nothing. Exceptions here are
    ''' only logged, so callers cannot tell that the write failed.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' The branch is chosen once per call from gDatabaseSchema.DbType. Every routine reads
            ' the same customerMsgList and advances the same counters.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending CustomerMsg Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub


    ''' <summary>
    ''' Upserts each record in customerMsgList into customermsg through the shared Access
    ''' connection. For each record it increments gRecordSent, raises progress and may count rows
    ''' with the same ListID. It then runs an UPDATE or an INSERT built only from the non-empty
    ''' fields and adds to gRowsUpdated or gRowsAdded. An error on one record is logged and
    ''' recorded, and the loop moves on; a cancel returns at once and leaves the remaining records
    ''' unwritten.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sqlCount As String = ""
        Dim sql As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        ' Declared as Object because ExecuteScalar returns Object, and compared with > 0 through
        ' late binding. It changes only when the existence query runs. When that query is skipped,
        ' the value from the previous record, or 0 for the first record, decides between UPDATE
        ' and INSERT.
        Dim recordCount As Object = 0

        For Each record As CustomerMsg In customerMsgList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record already exists.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The existence check runs when UserData support is on, when gAppendData is
                    ' empty or when the table already had records.
                    sqlCount = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sqlCount, oConnAccess)
                    ' If(record.ListID, "") replaces a Nothing ListID with an empty string so the
                    ' parameter always has a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    recordCount = commandAccess.ExecuteScalar()
                End If

                ' A count above zero takes the UPDATE path, so an existing ListID is overwritten
                ' field by field rather than inserted again.
                If recordCount > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Only non-empty fields go into SET, so an empty value from QuickBooks
                        ' leaves the stored column as it is. TimeCreated holds the text made by
                        ' DateTimeFromQBToDB, and Convert.ToDateTime parses it under the current
                        ' culture.
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If
                        ' Every field after TimeCreated is appended with a leading comma, so when
                        ' TimeCreated is empty the text begins "Set ,". This Replace drops that
                        ' comma. For example, with only Name set, "UPDATE customermsg Set
                        ' ,Name=@Name" becomes "UPDATE customermsg Set Name=@Name".
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")
                        ' OleDb binds parameters by position, not by name, so @ListID is added
                        ' last to match its place at the end of the statement. The WHERE clause is
                        ' added only when ListID is non-empty.
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            sql &= " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded are tallies that this class never resets.
                    gRowsUpdated += 1
                Else
                    ' Cleared for each record because the strings are declared outside the loop.
                    fields = ""
                    values = ""
                    sql = "INSERT INTO customermsg ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only field appended without a leading comma, so the column
                        ' and value lists start with it. The parameter order matches the
                        ' placeholder order, as OleDb needs.
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            fields &= "ListID"
                            values &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            fields &= ",TimeCreated"
                            values &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            fields &= ",TimeModified"
                            values &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            fields &= ",EditSequence"
                            values &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            fields &= ",Name"
                            values &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            fields &= ",IsActive"
                            values &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            fields &= ",UserData"
                            values &= ",@UserData"
                        End If
                        ' With ListID, Name and IsActive set, this gives "INSERT INTO customermsg
                        ' ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                        sql = sql & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The SQL text is logged to show which fields were bound for the failing record,
                ' and the loop then continues with the next one.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same upsert for each record as AccessPopulate, using SqlCommand on the shared SQL Server
    ''' connection. SqlClient binds the @ parameters by name, so the order they are added in does
    ''' not matter here.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sqlCount As String = ""
        Dim sql As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        Dim recordCount As Object = 0

        For Each record As CustomerMsg In customerMsgList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record already exists.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sqlCount = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sqlCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    recordCount = commandSQL.ExecuteScalar()
                End If

                ' SQL Server returns COUNT(*) as an Integer boxed in Object, and the comparison
                ' uses that numeric value.
                If recordCount > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If
                        ' Same removal of the leading comma as in AccessPopulate.
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            sql &= " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    fields = ""
                    values = ""
                    sql = "INSERT INTO customermsg ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            fields &= "ListID"
                            values &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            fields &= ",TimeCreated"
                            values &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            fields &= ",TimeModified"
                            values &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            fields &= ",EditSequence"
                            values &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            fields &= ",Name"
                            values &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            fields &= ",IsActive"
                            values &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            fields &= ",UserData"
                            values &= ",@UserData"
                        End If
                        ' Gives the same statement shape as the Access example, with @
                        ' placeholders.
                        sql = sql & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The record's ListID and SQL are logged, and the loop continues.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same upsert again, using MySqlCommand on the shared MySQL connection with the same @
    ''' parameter names as the SQL Server version.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sqlCount As String = ""
        Dim sql As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        Dim recordCount As Object = 0

        For Each record As CustomerMsg In customerMsgList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record already exists.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sqlCount = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    ' MySQL returns COUNT(*) as a 64-bit integer, which the > 0 check compares
                    ' through late binding.
                    recordCount = commandMySQL.ExecuteScalar()
                End If

                If recordCount > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If
                        ' Same removal of the leading comma as in AccessPopulate.
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            sql &= " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    fields = ""
                    values = ""
                    sql = "INSERT INTO customermsg ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            fields &= "ListID"
                            values &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            fields &= ",TimeCreated"
                            values &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            fields &= ",TimeModified"
                            values &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            fields &= ",EditSequence"
                            values &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            fields &= ",Name"
                            values &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            fields &= ",IsActive"
                            values &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            fields &= ",UserData"
                            values &= ",@UserData"
                        End If
                        sql = sql & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Oracle version of the upsert. Placeholders use a colon prefix, and each OracleParameter is
    ''' named without the colon.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sqlCount As String = ""
        Dim sql As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        Dim recordCount As Object = 0

        ' This is the same upsert as the other providers, apart from how IsActive is bound.
        For Each record As CustomerMsg In customerMsgList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record already exists.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' ODP.NET returns COUNT(*) as a decimal value, which the > 0 check still
                    ' compares as a number.
                    sqlCount = "SELECT COUNT(*) FROM customermsg WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlCount, oConnOracle)
                    ' ODP.NET binds by position unless BindByName is set on the command, which is
                    ' not done here, so parameters are always added in placeholder order.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(record.ListID, "")))
                    recordCount = commandOracle.ExecuteScalar()
                End If

                If recordCount > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            sql &= "TimeCreated=:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            sql &= ",TimeModified=:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", record.EditSequence))
                            sql &= ",EditSequence=:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", record.Name))
                            sql &= ",Name=:Name"
                        End If
                        If record.IsActive <> "" Then
                            ' The raw text from the QuickBooks response, for example "true", goes
                            ' to the column without conversion.
                            .Parameters.Add(New OracleParameter("IsActive", record.IsActive))
                            sql &= ",IsActive=:IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", record.UserData))
                            sql &= ",UserData=:UserData"
                        End If
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")
                        If record.ListID <> "" Then
                            ' Added last so its position matches the WHERE placeholder at the end
                            ' of the statement.
                            .Parameters.Add(New OracleParameter("ListID", record.ListID))
                            sql &= " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    fields = ""
                    values = ""
                    sql = "INSERT INTO customermsg ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", record.ListID))
                            fields &= "ListID"
                            values &= ":ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            fields &= ",TimeCreated"
                            values &= ",:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            fields &= ",TimeModified"
                            values &= ",:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", record.EditSequence))
                            fields &= ",EditSequence"
                            values &= ",:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", record.Name))
                            fields &= ",Name"
                            values &= ",:Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", record.IsActive))
                            fields &= ",IsActive"
                            values &= ",:IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", record.UserData))
                            fields &= ",UserData"
                            values &= ",:UserData"
                        End If
                        ' With ListID and Name set, this gives "INSERT INTO customermsg (
                        ' ListID,Name ) VALUES ( :ListID,:Name )".
                        sql = sql & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Parses a QuickBooks reply into CustomerMsg objects appended to the given list. The XML comes
    ''' from _Response when it is non-empty, otherwise from gResponse. _AddRs selects the
    ''' add-response element instead of the query-response element. Only the first matching element
    ''' is used and stored in gResponseNode, nothing is added when gStatusCode is negative, and
    ''' parse errors are logged and recorded.
    ''' </summary>
    Private Sub WalkCustomerMsgQueryRs(ByVal _customerMsgList As List(Of CustomerMsg), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            Dim responseXml As New XmlDocument()
            ' With XmlResolver set to Nothing, the loader does not resolve external entities or
            ' DTDs.
            responseXml.XmlResolver = Nothing
            If _Response <> "" Then
                responseXml.LoadXml(_Response)
            Else
                responseXml.LoadXml(gResponse)
            End If

            Dim responseNodes As XmlNodeList
            If _AddRs Then
                responseNodes = responseXml.GetElementsByTagName("CustomerMsgAddRs")
            Else
                responseNodes = responseXml.GetElementsByTagName("CustomerMsgQueryRs")
            End If

            If responseNodes.Count > 0 Then
                gResponseNode = responseNodes.Item(0)
                ' Convert.ToInt32 throws on a non-numeric status string, which leads to the Catch
                ' below with nothing added.
                If Not (Convert.ToInt32(gStatusCode) < 0) Then
                    ' The XPath starts with //, so it searches the whole document from the root
                    ' rather than only under gResponseNode. When the reply holds a single response
                    ' element, both give the same nodes.
                    Dim retNodes As XmlNodeList = gResponseNode.SelectNodes("//CustomerMsgRet")
                    For i As Integer = 0 To retNodes.Count - 1
                        Dim retNode As XmlNode = retNodes.Item(i)
                        WalkCustomerMsgRet(retNode, _customerMsgList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing CustomerMsg Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCustomerMsgQueryRs", ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Copies the child elements of one CustomerMsgRet node into a new CustomerMsg and appends it
    ''' to the list. A missing element leaves its property unassigned. VB string comparison treats
    ''' Nothing as equal to "", so the populate routines skip that column either way. UserData is
    ''' never set here.
    ''' </summary>
    Private Sub WalkCustomerMsgRet(ByVal CustomerMsgRet As XmlNode, ByVal _customerMsgList As List(Of CustomerMsg))
        Try
            If CustomerMsgRet Is Nothing Then Return

            Dim newRecord As New CustomerMsg
            With newRecord
                ' The ./ prefix limits each lookup to direct children of this node, and each
                ' SelectSingleNode runs twice, once for the test and once for the value.
                If CustomerMsgRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = CustomerMsgRet.SelectSingleNode("./ListID").InnerText
                ' Timestamps pass through DateTimeFromQBToDB before they are stored on the record.
                If CustomerMsgRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(CustomerMsgRet.SelectSingleNode("./TimeCreated").InnerText)
                If CustomerMsgRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(CustomerMsgRet.SelectSingleNode("./TimeModified").InnerText)
                If CustomerMsgRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CustomerMsgRet.SelectSingleNode("./EditSequence").InnerText
                If CustomerMsgRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = CustomerMsgRet.SelectSingleNode("./Name").InnerText
                ' IsActive stays as text here. AccessPopulate, SQLServerPopulate and
                ' MySQLServerPopulate convert it with Convert.ToBoolean, which accepts "true" and
                ' "false" in any letter case.
                If CustomerMsgRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = CustomerMsgRet.SelectSingleNode("./IsActive").InnerText
            End With
            ' The record is appended only if every field copied without an exception; otherwise it
            ' is skipped and the error is logged.
            _customerMsgList.Add(newRecord)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCustomerMsgRet", ex.Message, "")
        End Try
    End Sub

End Class
