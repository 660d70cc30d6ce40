' Moves QuickBooks payment-method list records between QuickBooks and a relational database in
' both directions. Populate and RefreshFromQB send a qbXML query, parse the PaymentMethodRet nodes
' into paymentMethodList with WalkPaymentMethodQueryRs, and then SendResponseToDatabase writes
' that list through the Access, SQL Server, MySQL or Oracle routine, updating or inserting by
' ListID. UpdateQB goes the other way: it reads rows marked for refresh, add or delete from the
' database, replays each one against QuickBooks and writes QuickBooks' reply back. Most state is
' shared through module-level globals such as gResponse, gStatusCode, gStatusMessage, gCancel and
' the open connection objects, so each request helper must run before the code that reads its
' results.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' Every path that writes to the database first clears and refills paymentMethodList and only then
''' calls SendResponseToDatabase, because the four database routines read only that field; a new
''' path that writes records must fill this same list rather than a local one.
''' </summary>
Public Class PaymentMethods

#Region "Member Variables"
    ''' <summary>
    ''' Records parsed from the latest QuickBooks reply and the only input of the database routines;
    ''' RefreshRecords and AddRecords replace it with a one-record list before each write, so its
    ''' contents after UpdateQB depend on the last refresh or add that reached parsing.
    ''' </summary>
    Public paymentMethodList As List(Of PaymentMethod)
    ''' <summary>
    ''' Database rows waiting to be pushed to QuickBooks, filled by UpdateQB from three queries in a
    ''' fixed order; the Operation text on each row decides what happens to it.
    ''' </summary>
    Public paymentMethodListToUpd As List(Of PaymentMethod)

    ''' <summary>
    ''' The QuickBooks-side name goes to the request helpers, trace calls and NewError reports,
    ''' while TableNameDB names the table for the shared database helpers; the SQL text in the four
    ''' populate routines spells paymentmethod out directly, so renaming the table means changing
    ''' both.
    ''' </summary>
    Public Const TableNameQB As String = "PaymentMethod"
    Public Const TableNameDB As String = "paymentmethod"
    ''' <summary>
    ''' The same qbTableName value is passed directly to the request helpers in this class instead
    ''' of through this constant.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.PaymentMethod
    ''' <summary>
    ''' Capability flags for this table. UpdateQB acts only on the add, delete and refresh
    ''' operations; a row whose Operation text is anything else is passed over without a request.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
#End Region

#Region "Constructor"
    ' Constructor
    Public Sub New()
        ' Both lists are created here so neither field is Nothing before the first Populate,
        ' RefreshFromQB or UpdateQB call.
        paymentMethodList = New List(Of PaymentMethod)
        paymentMethodListToUpd = New List(Of PaymentMethod)
    End Sub
#End Region

#Region "Events"
    ' events
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Carries a running count and a total: gRecordSent against gtotalRecord while writing to the
    ''' database, and gRecordDeleted or gRecordAdded against the table's delete or insert count
    ''' during UpdateQB.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a method notices gCancel set; the method then returns at once (False for the
    ''' public functions) and skips its remaining steps.
    ''' </summary>
    Public Event CancelEvent()
#End Region

#Region "Populate Method"
    ' Method Name: Populate - PaymentMethod
    ' Purpose: Populates the PaymentMethod tables
    ' Important: The list you are clearing (paymentMethodList) is the list that has to be the same as the list that you use when updating on WalkPaymentMethodRet
    Public Function Populate() As Boolean
        ' Full load: counts the QuickBooks records, queries them all, parses them, optionally
        ' empties or recreates the database table, opens the connection and writes. It returns
        ' False on cancel, an empty response, status code -1, a failed connection or an exception,
        ' and True after a write and also when QuickBooks reported nothing to load or any other
        ' status.
        Try
            'Logs Information
            glog.LogEntry(gInfo, "Populating PaymentMethod Table.", gMyName, False)

            'raise StatusEvent
            RaiseEvent StatusEvent("Populating PaymentMethod Table.")
            ' gRecordSent drives RecordEvent in the database routines, so it is zeroed before
            ' anything is written; it is zeroed again right before the write.
            gRecordSent = 0

            'clears the list
            paymentMethodList = New List(Of PaymentMethod)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            'Raise Cancel
            If gCancel Then
                ' Cancellation is checked between each slow step (count, query, parse), so a
                ' cancel requested during a long QuickBooks call ends the run before any database
                ' change.
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Sets gRetCount from QuickBooks; a count of "0" skips the query entirely and falls
            ' through to the status-message check at the end, which returns True.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.PaymentMethod)

            If gRetCount = "0" Then
                'This table is empty because it does not contain a payment type.
            Else
                ' raise StatusEvent
                RaiseEvent StatusEvent("Querying QuickBooks")

                'Raise Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Sends the XML request
                SendRequestToQB(TableNameQB, qbTableName.PaymentMethod)

                'raises StatusEvent
                RaiseEvent StatusEvent("QuickBooks Queried")

                'Raise Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Checks if response is an empty string
                If gResponse = "" Then
                    ' An empty gResponse means no reply text came back; the log carries whatever
                    ' message the request helper left in gStatusMessage.
                    glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Fills the status globals such as gStatusCode and gStatusMessage from this reply;
                ' every check below depends on it having run against the current response.
                GetAttributes(TableNameQB)

                'If status code is -1, parsing is cancelled
                If gStatusCode = "-1" Then
                    ' Status "-1" stops the run with False before anything is parsed or written.
                    glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'If status code is 0 run parsing code.
                If gStatusCode = "0" Then '0 means success: https://developer.intuit.com/docs/0080_quickbooks_sdks_and_samples/quickbooks_windows_sdk_and_web_connector/sdk_programmer_guide/qbxml_and_qbpos_status_codes
                    'logs Trace
                    TracePopulateSave(TableNameQB, "")
                    'Parses the received XML
                    WalkPaymentMethodQueryRs(paymentMethodList)

                    'raise StatusEvent
                    RaiseEvent StatusEvent("Sending records to database")
                    'Raise Cancel
                    If gCancel Then
                        ' This last cancel check comes after parsing but before the table is
                        ' recreated or emptied, so cancelling here leaves the database untouched.
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Updates the totalRecord variable
                    gtotalRecord = paymentMethodList.Count

                    'resets the value
                    gRecordSent = 0

                    'Checks if data will be appended

                    If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                        ' In "del" mode with an empty table, the table is either recreated or has
                        ' all rows removed before writing. When gTableHasRecords is True neither
                        ' happens, and the database routines run their ListID lookup so existing
                        ' rows are updated rather than duplicated.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        Call DeleteRecordFromDB(TableNameDB, True)
                    End If

                    'Opens Database Connection
                    If Not OpenDatabaseConnection() Then
                        ' Only Populate opens the connection; without it every record would fail
                        ' inside the database routines, so the run is cancelled instead.
                        glog.LogEntry(gError, "Error Populating PaymentMethod Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Writes paymentMethodList through the routine chosen by
                    ' gDatabaseSchema.DbType; per-record failures are logged there and do not
                    ' change the True result returned next.
                    SendResponseToDatabase()

                    Return True
                End If

            End If
            ' Reached when gRetCount was "0" or the status code was neither "0" nor "-1". An exact
            ' match on QuickBooks' no-match message is logged as a warning about an empty or
            ' unsupported table; any other message is logged as a failure to populate, but both
            ' branches return True.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "PaymentMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate PaymentMethod Table. " & gStatusMessage, gMyName, False)
                Return True
            End If

        Catch ex As Exception
            ' Exceptions are logged and recorded with NewError under TableNameQB, and the result
            ' is False.
            glog.LogEntry(gError, "Error Populating PaymentMethod  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

#Region "Refresh Method"
    ' Method Name: RefreshFromQB - PaymentMethod
    ' Purpose: Populates the PaymentMethod table from the database to the list without changing the record count of the list
    ' Important: The list you are clearing (paymentMethodtList) is the list that has to be the same as the list that you use when refreshing on WalkPaymentMethodRet
    Public Function RefreshFromQB() As Boolean
        ' Incremental counterpart of Populate: it first applies QuickBooks deletions through
        ' HandlesDeletedListFromQB, then sends the refresh-operation query, parses and writes the
        ' returned records. It never prepares the table or opens a connection, so the shared
        ' connection objects must already be open; it returns True only after a write.
        Try
            'Logs Information
            glog.LogEntry(gInfo, "Refreshing PaymentMethod Table.", gMyName, False)

            'raise StatusEvent
            RaiseEvent StatusEvent("Refreshing PaymentMethod Table.")
            gRecordSent = 0

            'clears the list
            paymentMethodList = New List(Of PaymentMethod)

            ' raise StatusEvent
            RaiseEvent StatusEvent("Querying QuickBooks")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' This call must stay before SendRequestToQB_RefreshOperation: it issues its own
            ' request and reads its own status into gStatusCode, which would otherwise replace the
            ' refresh reply's status before it is checked. It catches its own errors, so a failure
            ' there does not stop the refresh.
            HandlesDeletedListFromQB()

            'Sends the XML request
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.PaymentMethod)

            'raises StatusEvent
            RaiseEvent StatusEvent("QuickBooks Queried")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Checks if response is an empty string
            If gResponse = "" Then
                ' An empty reply ends the refresh with False, as in Populate.
                glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            'If status code is -1, parsing is cancelled
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'If status code is 0 run parsing code. 0 means everything worked ok.
            If gStatusCode = "0" Then
                'logs Trace
                TraceRefreshSave(TableNameQB)
                'Parses the received XML
                WalkPaymentMethodQueryRs(paymentMethodList)

                'raise StatusEvent
                RaiseEvent StatusEvent("Sending records to database")
                'Raise Cancel
                If gCancel Then
                    ' As in Populate, the final cancel check falls after parsing and before
                    ' anything reaches the database.
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Updates the totalRecord variable
                gtotalRecord = paymentMethodList.Count

                'resets the value
                gRecordSent = 0

                'Sends reponse to Database
                SendResponseToDatabase()

                ' The only True result of this method, reached after parsing and writing.
                Return True
            End If

            ' Both no-match messages are read as no changes since the last run and logged at info
            ' level; they still return False like the error path below, so only the log level and
            ' text tell them apart.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "PaymentMethod table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "PaymentMethod table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' Every other status, including non-zero codes that are not -1, ends here with False.
            glog.LogEntry(gError, "Error Refreshing PaymentMethod table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PaymentMethod table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

#End Region

#Region "New Handle deleted records function"
#Region "HandlesDeletedListFromQB"
    ''' <summary>
    ''' Asks QuickBooks which payment-method list records were deleted, parses them into the global
    ''' gListDeletedRetList, and then, each step under its own flag, removes those ListIDs from the
    ''' database table and passes each deleted record to SendListDeletedRecordsToDatabase. Both
    ''' steps use the same parsed list, and the database deletion runs first.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.PaymentMethod)
            GetAttributesListDeleted()
            ' Nothing further happens unless the deleted-list query succeeded; any other status
            ' code is ignored without a log entry.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                'handles delete first
                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' ResultDelete is declared once and passed with each ListID; a deletion is
                    ' logged with the record's PrintData only when ResultDelete is True after the
                    ' call.
                    Dim ResultDelete As Boolean = True

                    For Each curRet As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, curRet.ListID, ResultDelete)
                        If ResultDelete Then
                            glog.LogEntry(gInfo, curRet.PrintData, "ListDeleted", False)
                        End If
                    Next
                End If

                'second step: we will send the list of records back to them, and if they want to handle it
                'themselves they can do that in the VB module

                If gSendDeletedRecordsToDatabase = True Then
                    ' Runs independently of the deletion above, so with both flags on, a record is
                    ' removed from the table and also sent to SendListDeletedRecordsToDatabase.
                    For Each curRet As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(curRet)
                    Next
                End If

            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so RefreshFromQB always goes on to
            ' its main query.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB PaymentMethod table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
#End Region
#End Region

#Region "Update Method for ListDataObj"
    ' Method Name: UpdateQB - gPaymentMethodList
    ' Purpose: Updates to QuickBooks PaymentMethod tables
    ' Important: The list you are clearing (gPaymentMethodList) is the list that has to be the same as the list that you use after Deleting, Adding, or Refreshing a record on the Refresh Operation
    Public Function UpdateQB() As Boolean
        ' Pushes pending database changes to QuickBooks. It reads the marked rows into
        ' paymentMethodListToUpd, then dispatches each on its Operation text. Each record's
        ' failure is logged and skipped; only cancellation or an exception outside the loop
        ' returns False, and TraceUpdateSave runs only when the loop finishes.
        Try
            'Logs Information
            glog.LogEntry(gInfo, "Updating to QuickBooks. PaymentMethod table.", gMyName, False)

            'raise StatusEvent
            RaiseEvent StatusEvent("Updating to QuickBooks. PaymentMethod table.")
            gRecordSent = 0
            ' Numbers the add requests. It grows by one for every row, whatever its operation or
            ' outcome, so an add's ID is its position in paymentMethodListToUpd plus one: with two
            ' rows read first and an add third, the add is sent with request ID 3.
            Dim _requestID = 1

            ' Rebuilt on each call; DeleteRecords and AddRecords append ListID-keyed pairs so each
            ' sent request can be matched with its reply or error text.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            'clears the list
            paymentMethodListToUpd = New List(Of PaymentMethod)

            ' raise StatusEvent
            RaiseEvent StatusEvent("Querying database...")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Rows from the three queries are appended in the order the queries run, and the loop
            ' below handles them in that order; each reader is drained and closed before the next
            ' query, and a Nothing reader skips that group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    ' The loop below reads ListID, UserData and Operation from what SetDataFromDB
                    ' filled in from the current row.
                    Dim _tempPaymentMethod As New PaymentMethod
                    _tempPaymentMethod.SetDataFromDB(dataReaderObject)
                    paymentMethodListToUpd.Add(_tempPaymentMethod)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempPaymentMethod As New PaymentMethod
                    _tempPaymentMethod.SetDataFromDB(dataReaderObject)
                    paymentMethodListToUpd.Add(_tempPaymentMethod)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    Dim _tempPaymentMethod As New PaymentMethod
                    _tempPaymentMethod.SetDataFromDB(dataReaderObject)
                    paymentMethodListToUpd.Add(_tempPaymentMethod)
                End While
                dataReaderObject.Close()
            End If

            'raise StatusEvent
            RaiseEvent StatusEvent("Database queried")
            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These totals come from the table entry for gCurrentTableNameDB, not TableNameDB, so
            ' the caller must have set gCurrentTableNameDB to this table. They are the totals
            ' reported by RecordEvent in DeleteRecords and AddRecords; RefreshRecords raises no
            ' RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _tempPaymentMethod As PaymentMethod In paymentMethodListToUpd
                Try
                    'Set the values that you will be updating
                    gIDKEYUpdating = _tempPaymentMethod.ListID
                    ' Both globals must be set before dispatch: RefreshRecords queries QuickBooks
                    ' by gIDKEYUpdating, RefreshRecords and AddRecords copy gUserData onto the
                    ' record written back, and the error reports carry gIDKEYUpdating.
                    gUserData = _tempPaymentMethod.UserData

                    ' The three checks are separate Ifs on exact lowercase text, so an Operation
                    ' such as "Add" or "update" matches none of them and the row gets no request.
                    If _tempPaymentMethod.Operation = "delete" Then
                        DeleteRecords(_tempPaymentMethod)
                    End If

                    If _tempPaymentMethod.Operation = "add" Then
                        AddRecords(_tempPaymentMethod, _requestID)
                    End If
                    If _tempPaymentMethod.Operation = "refresh" Then
                        RefreshRecords(_tempPaymentMethod)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    ' The catch also advances the request ID, so adds later in the list keep their
                    ' position-based IDs after a failure.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                'Raise Cancel
                If gCancel Then
                    ' Checked after each row, so a row already in progress finishes before the
                    ' loop stops; returning here skips TraceUpdateSave.
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'logs Trace
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PaymentMethod table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Re-reads one record from QuickBooks by gIDKEYUpdating and overwrites its database row with
    ''' the result, keeping the application's UserData. It replaces paymentMethodList with a
    ''' one-record list because SendResponseToDatabase writes whatever that field holds.
    ''' </summary>
    Private Sub RefreshRecords(_tempPaymentMethod As PaymentMethod)
        Try
            'raise StatusEvent
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_ListID(TableNameQB, qbTableName.PaymentMethod, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' Success needs both a severity other than "Error" and a non-empty reply; a warning
            ' severity still counts as success.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                'Parses the received XML
                paymentMethodList = New List(Of PaymentMethod)
                ' WalkPaymentMethodRet never reads UserData from the XML, so gUserData is copied
                ' onto the parsed record before writing; if no PaymentMethodRet was parsed, First
                ' throws and the catch below records the error.
                WalkPaymentMethodQueryRs(paymentMethodList, gResponse)
                'Sending the UserData used on the application to the Userdata field on QuickBooks
                paymentMethodList.First.UserData = gUserData

                SendResponseToDatabase()

                ' gOperationResult is the value SetOperationFieldListID sends to the row's
                ' Operation column, keyed by the ListID QuickBooks returned.
                gOperationResult = "Refreshed"

                SetOperationFieldListID(TableNameDB, paymentMethodList.First.ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning, but the error log and NewError below run
                ' for every failure, that one included.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "PaymentMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database PaymentMethod Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                Return
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one list record in QuickBooks by ListID and, on success with gRefreshDatabase set,
    ''' removes the matching database row. In trial mode nothing is sent and nothing is added to the
    ''' request and response lists.
    ''' </summary>
    Private Sub DeleteRecords(_tempPaymentMethod As PaymentMethod)
        Try
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            'raise StatusEvent
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteListRecordFromQB(_tempPaymentMethod.ListID, TableNameQB)
            ' The request and response are recorded whether or not the delete succeeded;
            ' gResponseQBError is appended so any error text the send left there is kept with the
            ' reply.
            gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then 'status code that returns when your transaction is successful
                'If deleted you will move the counter that delete worked
                gRecordDeleted = gRecordDeleted + 1

                ' gRecordDeleted counts only successful deletes and is reported against
                ' gRecordDeleteCount.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                'logs Trace
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPaymentMethod.ListID, gMyName, False)

                'Marks the record as deleted from the database if it was successful
                If gRefreshDatabase Then
                    ' The database row is removed only after QuickBooks confirmed the delete, so a
                    ' failed QuickBooks delete leaves the row in place.
                    DeleteListRecordFromDB(TableNameDB, _tempPaymentMethod.ListID, Nothing)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPaymentMethod.ListID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                'logs error
                glog.LogEntry(gError, "Error deleting record. Table: PaymentMethod. Record: " & _tempPaymentMethod.ListID & ". " & gStatusMessage, gMyName, False)
                ' On failure the Operation column is set to "Error" only when
                ' gSetOperationFieldToResult is on; otherwise the row's Operation value is left as
                ' it was.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    'Sends result to Operation column field to push back to the database
                    SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one new record to QuickBooks as an add request numbered _requestID. Validation by
    ''' CheckBeforeSend_AddRq comes first; then header, body from BuildXml_AddRq and footer are
    ''' assembled in gXmlBuilder in that order, and the reply's status is read through
    ''' GetAttributesFromAddRs.
    ''' </summary>
    Private Sub AddRecords(_tempPaymentMethod As PaymentMethod, _requestID As Integer)
        Try
            'raise StatusEvent
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            'Raise Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' CheckBeforeSend_AddRq and BuildXml_AddRq both signal success with an empty string;
            ' any returned text is an error message and stops the add before anything is sent.
            Dim _errMsg As String = ""
            'Tests that there is no error populating the lists
            'Override the function and depending on the buildrequest you can customize if you want to push or not
            _errMsg = _tempPaymentMethod.CheckBeforeSend_AddRq()
            If _errMsg = "" Then
                'If no errors then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Build base XML
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim _tempXml As String = _tempPaymentMethod.BuildXml_AddRq()

                'exits if building the xml returned any text
                If _tempXml <> "" Then
                    ' Any text from BuildXml_AddRq (which has logged and recorded the error) ends
                    ' the add here. No request is sent, and the row is marked like a rejected add.
                    gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, _tempXml))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Build footer XML
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                BuildXmlTableFooterAddRq(TableNameQB)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Sends Request to QuickBooks and Gets Back Response
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                gResponse = gXmlBuilder.NewSendRequest()
                ' gOperationResult starts as "Error" when gResponseQBError holds text and as the
                ' status severity otherwise. It is replaced below in every case except success
                ' with both gRefreshDatabase and gSetOperationFieldToResult off, where the value
                ' is left but never written.
                GetAttributesFromAddRs(TableNameQB)

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gResponse & gResponseQBError))

                ' Success requires a severity other than "Error" and a non-empty reply, as in
                ' RefreshRecords.
                If gStatusSeverity <> "Error" And gResponse <> "" Then ', Populates the Database with the data sent back from QuickBooks

                    ' This counts only the adds that succeeded.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' The row is deleted under the ListID it had in the database and the record
                    ' from the reply is then written under the ListID QuickBooks returned, so the
                    ' table ends with one row for the record whether or not that ListID changed;
                    ' the Operation column is set on the returned ListID.
                    If gRefreshDatabase Then
                        'Cleans the Record Before adding it back
                        DeleteListRecordFromDB(TableNameDB, _tempPaymentMethod.ListID, Nothing)

                        'First we will need to loop thru all the records returned to load the List that we will be sending to the Database.
                        paymentMethodList = New List(Of PaymentMethod) 'The list you are clearing (paymentMethodList) is the list that has to be the same as the list that you use when updating to the db on WalkPaymentMethodRet

                        ' True makes the parser look for PaymentMethodAddRs, the element an add
                        ' reply carries instead of PaymentMethodQueryRs.
                        WalkPaymentMethodQueryRs(paymentMethodList, gResponse, True)
                        'Sending the UserData used on the application to the Userdata field on QuickBooks
                        paymentMethodList.First.UserData = gUserData

                        SendResponseToDatabase()

                        gOperationResult = "Added"

                        SetOperationFieldListID(TableNameDB, paymentMethodList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row is only marked "Added", and only when
                        ' gSetOperationFieldToResult is on.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            'Sends result to Operation column field to push back to the database
                            SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                        End If
                    End If
                Else
                    ' A rejected add always sets the Operation column to "Error", while the
                    ' validation failure below does so only when gSetOperationFieldToResult is on.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)

                    glog.LogEntry(gError, "Error adding record. Table: PaymentMethod. " & gStatusMessage, gMyName, False)
                    'Sends result to Operation column field to push back to the database
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failures are still recorded in the request and response lists, with
                ' the validation text in the response slot.
                gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, _errMsg))

                'there was an error on the _errMsg string
                glog.LogEntry(gError, "PaymentMethod table. ListID: " & _tempPaymentMethod.ListID & ". Error . " & _errMsg, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    'Sends result to Operation column field to push back to the database
                    SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _errMsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Send Response For RefreshFromQB Method"
    'Sends the Response to the Database. This code is the code that populates it's respective table on your database
    Private Sub SendResponseToDatabase()
        ' Exceptions escaping a routine are only logged here, without a NewError record, and the
        ' calling method still goes on to its normal result.
        Try
            ' SQLServer and Azure share one path. Any other DbType writes nothing.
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
            glog.LogEntry(gError, "Error Sending PaymentMethod Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#Region "Process for Access Database"
    ''' <summary>
    ''' Updates or inserts each record of paymentMethodList in the Access table through OleDb. OleDb
    ''' binds parameters by position, not by name, so each AddWithValue call is made in the same
    ''' order its placeholder appears in the SQL; moving one without the other puts values in the
    ''' wrong columns.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _selectCmd As String = ""
        Dim _queryString As String = ""
        Dim _columnNames As String = ""
        Dim _values As String = ""
        ' Declared outside the loop and typed Object to hold ExecuteScalar's result; the
        ' comparison with 0 below is late-bound, so it works with whatever numeric type the
        ' provider returns for COUNT(*).
        Dim _recordCount As Object = 0

        'reads through the list and input the records on the database
        For Each _tempPaymentMethod As PaymentMethod In paymentMethodList
            Try
                ' A cancel returns at once, leaving the remaining records unwritten and those
                ' already written in place.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _queryString = ""
                'raise StatusEvent
                RaiseEvent StatusEvent("Sending to database: PaymentMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs only when one of these globals calls for it. They are not
                ' changed inside the loop, so if the lookup is skipped for the first record it is
                ' skipped for all, _recordCount stays 0 and every record is inserted, as after the
                ' table was emptied in "del" mode.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _selectCmd = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(_selectCmd, oConnAccess)
                    ' If(ListID, "") turns a Nothing ListID into an empty string so the parameter
                    ' always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_tempPaymentMethod.ListID, ""))
                    _recordCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' The SET list holds only fields with text, so an empty field leaves its column
                ' unchanged. Only TimeCreated is added without a leading comma, and the Replace
                ' below drops the comma when it is absent: with only Name "Cash" set, the text is
                ' "UPDATE paymentmethod Set ,Name=@Name" before the Replace and "UPDATE
                ' paymentmethod Set Name=@Name" after.
                If _recordCount > 0 Then
                    ' if there is a match then update
                    _queryString = "UPDATE paymentmethod Set "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            ' Dates go through Convert.ToDateTime and IsActive through
                            ' Convert.ToBoolean; text that does not parse throws, and the catch
                            ' below skips that record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _queryString += "TimeCreated=@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _queryString += ",TimeModified=@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _queryString += ",EditSequence=@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _queryString += ",Name=@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _queryString += ",IsActive=@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _queryString += ",PaymentMethodType=@PaymentMethodType"
                        End If
                        ' UserData is written only when non-empty, so an empty value never
                        ' overwrites one already stored; RefreshRecords and AddRecords copy
                        ' gUserData onto the record before it reaches here.
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _queryString += ",UserData=@UserData"
                        End If
                        _queryString = _queryString.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _queryString += " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count statements executed, one per record, not
                    ' rows reported as affected.
                    gRowsUpdated += 1
                Else
                    ' Column and value lists are built in step and only for non-empty fields, so
                    ' an omitted column gets the table's default. With only ListID, Name and
                    ' IsActive set, the text becomes "INSERT INTO paymentmethod (
                    ' ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                    _columnNames = ""
                    _values = ""
                    'if there is no match then insert new record
                    _queryString = "INSERT INTO paymentmethod ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _columnNames += "ListID"
                            _values += "@ListID"
                        End If
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _columnNames += ",TimeCreated"
                            _values += ",@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _columnNames += ",TimeModified"
                            _values += ",@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _columnNames += ",EditSequence"
                            _values += ",@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _columnNames += ",Name"
                            _values += ",@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _columnNames += ",IsActive"
                            _values += ",@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _columnNames += ",PaymentMethodType"
                            _values += ",@PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _columnNames += ",UserData"
                            _values += ",@UserData"
                        End If
                        _queryString = _queryString & _columnNames & " ) VALUES ( " & _values & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log includes the SQL built so far, which shows how far the record got before
                ' failing; the loop then moves to the next record.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempPaymentMethod.ListID & ". " & _queryString & " " & ex.Message, gMyName, False)
                'Updates Status Events
                NewError(TableNameQB, "Populating Access", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
#End Region
#Region "Process for SQL Server Database"
    ''' <summary>
    ''' The same update-or-insert as AccessPopulate through SqlClient on oConnSQL, used for both SQL
    ''' Server and Azure; SqlClient matches @ parameters by name. Each routine spells out its own
    ''' SQL, so a column change must be made in all four.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim _selectCmd As String = ""
        Dim _queryString As String = ""
        Dim _columnNames As String = ""
        Dim _values As String = ""
        Dim _recordCount As Object = 0

        'reads through the list and input the records on the database
        For Each _tempPaymentMethod As PaymentMethod In paymentMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _queryString = ""
                'raise StatusEvent
                RaiseEvent StatusEvent("Sending to database: PaymentMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as AccessPopulate: when none of the three globals calls for it,
                ' the lookup is skipped for every record and all are inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _selectCmd = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(_selectCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_tempPaymentMethod.ListID, ""))
                    _recordCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                If _recordCount > 0 Then
                    ' if there is a match then update
                    _queryString = "UPDATE paymentmethod Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _queryString += "TimeCreated=@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _queryString += ",TimeModified=@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _queryString += ",EditSequence=@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _queryString += ",Name=@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _queryString += ",IsActive=@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _queryString += ",PaymentMethodType=@PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _queryString += ",UserData=@UserData"
                        End If
                        ' Drops the stray comma left when TimeCreated is empty, as in the Access
                        ' routine.
                        _queryString = _queryString.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _queryString += " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    _columnNames = ""
                    _values = ""
                    'if there is no match then insert new record
                    _queryString = "INSERT INTO paymentmethod ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _columnNames += "ListID"
                            _values += "@ListID"
                        End If
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _columnNames += ",TimeCreated"
                            _values += ",@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _columnNames += ",TimeModified"
                            _values += ",@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _columnNames += ",EditSequence"
                            _values += ",@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _columnNames += ",Name"
                            _values += ",@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _columnNames += ",IsActive"
                            _values += ",@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _columnNames += ",PaymentMethodType"
                            _values += ",@PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _columnNames += ",UserData"
                            _values += ",@UserData"
                        End If
                        _queryString = _queryString & _columnNames & " ) VALUES ( " & _values & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempPaymentMethod.ListID & ". " & _queryString & " " & ex.Message, gMyName, False)
                'Updates Status Events
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
#End Region
#Region "Process for MySQL Server Database"
    ''' <summary>
    ''' The same update-or-insert on oConnMySQL with MySqlCommand; the MySQL provider accepts the @
    ''' placeholders, so the SQL text is identical to the SQL Server routine.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim _selectCmd As String = ""
        Dim _queryString As String = ""
        Dim _columnNames As String = ""
        Dim _values As String = ""
        Dim _recordCount As Object = 0

        'reads through the list and input the records on the database
        For Each _tempPaymentMethod As PaymentMethod In paymentMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _queryString = ""
                'raise StatusEvent
                RaiseEvent StatusEvent("Sending to database: PaymentMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as the other routines, with the same all-insert result when it
                ' is skipped.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _selectCmd = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(_selectCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_tempPaymentMethod.ListID, ""))
                    _recordCount = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If _recordCount > 0 Then
                    ' if there is a match then update
                    _queryString = "UPDATE paymentmethod Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _queryString += "TimeCreated=@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _queryString += ",TimeModified=@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _queryString += ",EditSequence=@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _queryString += ",Name=@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _queryString += ",IsActive=@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _queryString += ",PaymentMethodType=@PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _queryString += ",UserData=@UserData"
                        End If
                        _queryString = _queryString.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _queryString += " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    _columnNames = ""
                    _values = ""
                    'if there is no match then insert new record
                    _queryString = "INSERT INTO paymentmethod ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPaymentMethod.ListID)
                            _columnNames += "ListID"
                            _values += "@ListID"
                        End If
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated))
                            _columnNames += ",TimeCreated"
                            _values += ",@TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified))
                            _columnNames += ",TimeModified"
                            _values += ",@TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPaymentMethod.EditSequence)
                            _columnNames += ",EditSequence"
                            _values += ",@EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPaymentMethod.Name)
                            _columnNames += ",Name"
                            _values += ",@Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPaymentMethod.IsActive))
                            _columnNames += ",IsActive"
                            _values += ",@IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", _tempPaymentMethod.PaymentMethodType)
                            _columnNames += ",PaymentMethodType"
                            _values += ",@PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPaymentMethod.UserData)
                            _columnNames += ",UserData"
                            _values += ",@UserData"
                        End If
                        _queryString = _queryString & _columnNames & " ) VALUES ( " & _values & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempPaymentMethod.ListID & ". " & _queryString & " " & ex.Message, gMyName, False)
                'Updates Status Events
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
#End Region
#Region "Process for Oracle Database"
    ''' <summary>
    ''' The same update-or-insert on oConnOracle, using :name placeholders and OracleParameter
    ''' objects named without the colon. OracleCommand binds by position unless BindByName is set,
    ''' which is not done here, so each Parameters.Add must stay in the same order as its
    ''' placeholder in the SQL.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _selectCmd As String = ""
        Dim _queryString As String = ""
        Dim _columnNames As String = ""
        Dim _values As String = ""
        Dim _recordCount As Object = 0

        'reads through the list and input the records on the database
        For Each _tempPaymentMethod As PaymentMethod In paymentMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _queryString = ""
                'raise StatusEvent
                RaiseEvent StatusEvent("Sending to database: PaymentMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' A single positional parameter fills :ListID; the late-bound comparison below
                    ' accepts the numeric type Oracle returns for the count.
                    _selectCmd = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(_selectCmd, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_tempPaymentMethod.ListID, "")))
                    _recordCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If _recordCount > 0 Then
                    ' if there is a match then update
                    _queryString = "UPDATE paymentmethod Set "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated)))
                            _queryString += "TimeCreated=:TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified)))
                            _queryString += ",TimeModified=:TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempPaymentMethod.EditSequence))
                            _queryString += ",EditSequence=:EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempPaymentMethod.Name))
                            _queryString += ",Name=:Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            ' Unlike the other three routines, IsActive is bound as the text
                            ' WalkPaymentMethodRet read rather than through Convert.ToBoolean.
                            .Parameters.Add(New OracleParameter("IsActive", _tempPaymentMethod.IsActive))
                            _queryString += ",IsActive=:IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodType", _tempPaymentMethod.PaymentMethodType))
                            _queryString += ",PaymentMethodType=:PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempPaymentMethod.UserData))
                            _queryString += ",UserData=:UserData"
                        End If
                        _queryString = _queryString.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _tempPaymentMethod.ListID))
                            _queryString += " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    _columnNames = ""
                    _values = ""
                    'if there is no match then insert new record
                    _queryString = "INSERT INTO paymentmethod ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempPaymentMethod.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _tempPaymentMethod.ListID))
                            _columnNames += "ListID"
                            _values += ":ListID"
                        End If
                        If _tempPaymentMethod.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempPaymentMethod.TimeCreated)))
                            _columnNames += ",TimeCreated"
                            _values += ",:TimeCreated"
                        End If
                        If _tempPaymentMethod.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempPaymentMethod.TimeModified)))
                            _columnNames += ",TimeModified"
                            _values += ",:TimeModified"
                        End If
                        If _tempPaymentMethod.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempPaymentMethod.EditSequence))
                            _columnNames += ",EditSequence"
                            _values += ",:EditSequence"
                        End If
                        If _tempPaymentMethod.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempPaymentMethod.Name))
                            _columnNames += ",Name"
                            _values += ",:Name"
                        End If
                        If _tempPaymentMethod.IsActive <> "" Then
                            ' The insert path binds IsActive as text in the same way.
                            .Parameters.Add(New OracleParameter("IsActive", _tempPaymentMethod.IsActive))
                            _columnNames += ",IsActive"
                            _values += ",:IsActive"
                        End If
                        If _tempPaymentMethod.PaymentMethodType <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodType", _tempPaymentMethod.PaymentMethodType))
                            _columnNames += ",PaymentMethodType"
                            _values += ",:PaymentMethodType"
                        End If
                        If _tempPaymentMethod.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempPaymentMethod.UserData))
                            _columnNames += ",UserData"
                            _values += ",:UserData"
                        End If
                        _queryString = _queryString & _columnNames & " ) VALUES ( " & _values & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _queryString
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _tempPaymentMethod.ListID & ". " & _queryString & " " & ex.Message, gMyName, False)
                'Updates Status Events
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
#End Region
#End Region

#Region "Walk Method"

#Region "WalkPaymentMethodQueryRs"
    ' Method Name:Walk Methods
    ' Purpose: It breaks from from root element to each node representing a record
    Private Sub WalkPaymentMethodQueryRs(_paymentMethodList As List(Of PaymentMethod), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        ' Parses a qbXML reply into PaymentMethod objects and appends them to the list passed in
        ' without clearing it. The reply is _Response when given, otherwise gResponse, and _AddRs
        ' picks which response element is looked for. Records are added only when that element
        ' exists and gStatusCode is zero or more.
        Try
            Dim _xmlDocumentObject As New XmlDocument
            Dim _xmlNodeListObject As XmlNodeList

            If _Response <> "" Then
                ' LoadXml throws on malformed or empty text; the catch logs and records it, and
                ' nothing is appended to the list.
                _xmlDocumentObject.LoadXml(_Response)
            Else
                _xmlDocumentObject.LoadXml(gResponse)
            End If

            'checks if it's a add rs or a query rs
            If _AddRs Then 'if it comes from a Add call from the QB SDK
                _xmlNodeListObject = _xmlDocumentObject.GetElementsByTagName("PaymentMethodAddRs")
            Else 'if it comes from a Query Call from the QB SDK 
                _xmlNodeListObject = _xmlDocumentObject.GetElementsByTagName("PaymentMethodQueryRs")
            End If

            If _xmlNodeListObject.Count > 0 Then
                ' gResponseNode is a shared global and is left pointing into this reply.
                ' Convert.ToInt32 on gStatusCode throws for non-numeric text, which the catch
                ' reports as a parse error.
                gResponseNode = _xmlNodeListObject.Item(0)
                'If the gStatusCode is lest than 0, it is an error on the response, and there is no data. 0 means success.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'Receives and Spits the <PaymentMethodRet> response to the WalkPaymentMethodRet function.
                    'This is where it will break each of the records. 1 whole record its represented by a PaymentMethodRet.
                    Dim _xmlNodeListObjectR As XmlNodeList = gResponseNode.SelectNodes("//PaymentMethodRet") 'Gets each of the PaymentMethods
                    ' The XPath //PaymentMethodRet searches the whole document, not only under
                    ' gResponseNode, so every PaymentMethodRet in the reply is walked.
                    For i As Integer = 0 To _xmlNodeListObjectR.Count - 1
                        'Sends each PaymentMethod data to WalkPaymentMethodRet
                        WalkPaymentMethodRet(_xmlNodeListObjectR.Item(i), _paymentMethodList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PaymentMethod Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPaymentMethodQueryRs", ex.Message, "")
        End Try
    End Sub
#End Region

#Region "WalkPaymentMethodRet"
    ''' <summary>
    ''' Builds one PaymentMethod from a PaymentMethodRet node and appends it to the given list. Each
    ''' child element is copied only when present, so a missing element leaves that property at the
    ''' PaymentMethod default, and UserData is never read from the XML.
    ''' </summary>
    Private Sub WalkPaymentMethodRet(ByVal PaymentMethodRet As XmlNode, _paymentMethodList As List(Of PaymentMethod))
        Try
            ' A Nothing node is ignored, so no empty record is added.
            If PaymentMethodRet Is Nothing Then
                Return
            End If

            Dim _tempPaymentMethod As New PaymentMethod
            'This is the main object that is transferred outside the SDK modules.
            'On each module of the SDK (depending on what is necesary), on WalkQueryRs, we need to add a new list and add it to the calling proccess (look for var, gPaymentMethodList, and add another list for your transfer object).
            With _tempPaymentMethod
                'Check to see if the optional fields exists. If so transfers it's data
                '------------------------------------------------------------------
                '-        Add your logic for the data that you want to send       - 
                '------------------------------------------------------------------
                If Not PaymentMethodRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = PaymentMethodRet.SelectSingleNode("./ListID").InnerText
                ' Timestamps pass through DateTimeFromQBToDB before storage, and the database
                ' routines later parse that text with Convert.ToDateTime, so the two must stay
                ' compatible.
                If Not PaymentMethodRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(PaymentMethodRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not PaymentMethodRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(PaymentMethodRet.SelectSingleNode("./TimeModified").InnerText)
                If Not PaymentMethodRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = PaymentMethodRet.SelectSingleNode("./EditSequence").InnerText
                If Not PaymentMethodRet.SelectSingleNode("./Name") Is Nothing Then .Name = PaymentMethodRet.SelectSingleNode("./Name").InnerText
                If Not PaymentMethodRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = PaymentMethodRet.SelectSingleNode("./IsActive").InnerText
                If Not PaymentMethodRet.SelectSingleNode("./PaymentMethodType") Is Nothing Then .PaymentMethodType = PaymentMethodRet.SelectSingleNode("./PaymentMethodType").InnerText
            End With
            'Adds the populated object to the list that will be used to update the database.
            _paymentMethodList.Add(_tempPaymentMethod)
        Catch ex As Exception
            ' An exception while reading one node is logged and recorded, that record is not
            ' added, and the caller's loop goes on to the next node.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPaymentMethodRet", ex.Message, "")
        End Try
    End Sub
#End Region

#End Region
End Class
