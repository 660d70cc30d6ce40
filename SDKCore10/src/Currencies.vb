' Keeps a local database table of currency records in step with QuickBooks, in both directions.
' Populate and RefreshFromQB send a query and parse the XML reply into currencyList through
' WalkCurrencyQueryRs and WalkCurrencyRet. SendResponseToDatabase then upserts each record by
' ListID through the Access, SQL Server/Azure, MySQL or Oracle writer. UpdateQB goes the other
' way: it loads rows flagged for refresh, update or add into currencyList and hands each one to
' RefreshRecords, ModRecords or AddRecords, which build and send a request and may write the
' returned record back. Nearly all state passes through module-level globals such as gResponse,
' gStatusCode, gCancel, the counters and the open connections, so each step depends on the call
' before it having set them, and gCancel is polled between stages to stop early.
Imports System.Data.OleDb
Imports System.Xml
Imports MySql.Data
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' An instance holds the working list for the currency table. The public functions are the entry
''' points and report progress through the three events. The private members all act on currencyList
''' and the shared globals rather than on parameters and return values.
''' </summary>
Public Class Currencies

    ''' <summary>
    ''' This name goes into QuickBooks requests, trace calls and NewError records, while TableNameDB
    ''' is the lowercase name used in SQL text and local table helpers. The two are passed
    ''' separately, so renaming one does not change the other.
    ''' </summary>
    Public Const TableNameQB As String = "Currency"
    Public Const TableNameDB As String = "currency"
    ''' <summary>
    ''' The request calls in this class pass qbTableName.Currency directly rather than reading this
    ''' constant.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Currency

    '--------------------------------------------------------------------------------------
    'Inteface Permissions Rules for Tables
    '--------------------------------------------------------------------------------------
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = False  'DeleteAllows is not supported by QuickBooks
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ' The following is a list of Classes
    Public currencyList As New List(Of Currency)

    '--------------------------------------------------------------------------------------
    'Events Section
    '--------------------------------------------------------------------------------------
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' The populate writers pass gRecordSent against gtotalRecord. AddRecords and ModRecords pass
    ''' their running added or updated count against the expected count taken from gTableList, for
    ''' example 3 of 5.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised each time gCancel is seen True, just before a method stops. Callers get no other
    ''' cancel signal: functions return False and subs simply leave.
    ''' </summary>
    Public Event CancelEvent()

    '--------------------------------------------------------------------------------------
    'Populate Section
    '--------------------------------------------------------------------------------------
    Public Function Populate() As Boolean
        ' Loads the whole QuickBooks currency list into the local table. It returns False on
        ' cancel, an empty response, no database connection or an exception. It returns True on
        ' success and also on any non-zero QuickBooks status, so a failed query here does not stop
        ' a caller that runs tables in sequence.
        Try

            'Send notification
            glog.LogEntry(gInfo, "Populating Currency Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Currency Table.")

            'Reset the record counter
            gRecordSent = 0

            ' Starts from an empty list because WalkCurrencyQueryRs appends and
            ' SendResponseToDatabase writes every entry it finds; entries left from an earlier run
            ' would be written again.
            currencyList = New List(Of Currency)

            '
            'Query QuickBooks
            '
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is checked both before and after the request, so a cancel raised while
            ' QuickBooks is being queried is honoured before any parsing or database work starts.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reply arrives in gResponse rather than as a return value, and everything below
            ' reads that global.
            SendRequestToQB(TableNameQB, qbTableName.Currency)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Trap error if enalbed
            If gResponse = "" Then
                ' With no reply there is nothing to parse, so the status message is logged and the
                ' function returns False. The non-zero status case in the Else branch below
                ' returns True instead.
                glog.LogEntry(gError, "Currency: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' GetAttributes runs on this reply before gStatusCode is read, so the test below
            ' concerns this response rather than an earlier one.
            GetAttributes(TableNameQB)

            ' Status code 0 is the only path that parses and writes records; any other code falls
            ' through to the Else branch.
            If gStatusCode = "0" Then

                TracePopulateSave(TableNameQB, "")

                'Parse the results.
                WalkCurrencyQueryRs(currencyList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total is fixed to the parsed count before writing so progress reads as, for
                ' example, 4 of 12. gRecordSent is reset again because each writer increments it
                ' once per row.
                gtotalRecord = currencyList.Count
                gRecordSent = 0

                ' Table preparation happens only in "del" mode when gTableHasRecords is False.
                ' With create-from-scratch the table is recreated; otherwise its rows are deleted.
                ' In every other combination existing rows stay, and the writers upsert by ListID.
                If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then

                    'Delete and Create Table
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

                ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then

                    'Delete Table records
                    DeleteRecordFromDB(TableNameDB, True)

                End If

                ' The connection is opened after table preparation and before any row is written.
                ' Without it the writers have no connection to use, so the run is cancelled and
                ' reported as failed.
                If OpenDatabaseConnection() = False Then
                    glog.LogEntry(gError, "Error Populating Currency Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' If a Response Node is returned call the function to populate the records on the Database.
                SendResponseToDatabase()

                ' True here means the write pass ran. The writers catch per-row failures, log them
                ' and carry on, so those failures do not change this result.
                Return True

            Else

                ' If there's no Response Node then checks the status message and return True to continue if is one of the below.
                ' Some companies do not use some tables and therefore will error on population but should continue the below conditions.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" _
                        Or gStatusMessage.Contains("This feature is not enabled") Then
                    glog.LogEntry(gInfo, "Currency is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return True
                Else
                    ' Any other non-zero status is logged only as a warning and still returns
                    ' True, so the caller moves on to its next table.
                    glog.LogEntry(gWarning, "Could not populate Currency Table. " & gStatusMessage, gMyName, False)
                    Return True
                End If

            End If

        Catch ex As Exception
            ' An exception from any step above that was not caught deeper is logged, recorded with
            ' NewError under the QuickBooks table name, and turned into False.
            glog.LogEntry(gError, "Error Populating Currency  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Currency  Table. ", ex.Message, "")
            Return False
        End Try
    End Function

    '--------------------------------------------------------------------------------------
    'Refresh Section
    '--------------------------------------------------------------------------------------
    Public Function RefreshFromQB() As Boolean
        ' Handles records deleted in QuickBooks first, then requests the refresh set and upserts
        ' it. Unlike Populate, it does no table preparation and does not call
        ' OpenDatabaseConnection. It returns False for every non-zero status, including the
        ' no-match and not-enabled statuses that Populate treats as success.
        Try
            'Send notification
            glog.LogEntry(gInfo, "Refreshing Currency Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Currency Table.")

            'Reset the record counter
            gRecordSent = 0

            currencyList = New List(Of Currency)

            ' Deletions are processed before the change query. Errors raised there are logged
            ' inside HandlesDeletedListFromQB and do not stop the refresh.
            HandlesDeletedListFromQB()

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '
            'Query QuickBooks
            '
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The refresh variant of the request is sent; which records it asks for is decided
            ' inside SendRequestToQB_RefreshOperation, not here.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Currency)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Trap error if enalbed
            If gResponse = "" Then
                glog.LogEntry(gError, "Currency: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                'Parse the results.
                WalkCurrencyQueryRs(currencyList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counters are reset as in Populate. Because no table preparation happens in this
                ' path, every parsed record is upserted into whatever rows already exist.
                gtotalRecord = currencyList.Count
                gRecordSent = 0

                ' If a Response Node is returned call the function to populate the records on the Database.
                SendResponseToDatabase()

                Return True

            Else

                ' If there's no Response Node then checks the status message and return True to continue if is one of the below.
                ' Some companies do not use some tables and therefore will error on population but should continue the below conditions.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" _
                        Or gStatusMessage.Contains("This feature is not enabled") Then
                    ' In a refresh, the no-match and not-enabled statuses are logged as
                    ' information meaning nothing changed, yet the function still returns False,
                    ' the same result an error gives.
                    glog.LogEntry(gInfo, "Currency table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False

                ElseIf gStatusMessage = "Currency table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                Else
                    ' Other statuses are logged as errors. For a non-zero status this function
                    ' writes no NewError entry; it writes one only when an exception is caught.
                    glog.LogEntry(gError, "Error Refreshing Currency table. " & gStatusMessage, gMyName, False)
                    Return False
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Currency table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    'Handles Deleted List From QuickBooks
    '------------------------------------------------------------------------------------------------
    Private Sub HandlesDeletedListFromQB()

        ' Asks QuickBooks for deleted list entries of this table. Depending on two global
        ' switches, it removes the matching local rows, writes the deleted entries to the
        ' database, does both, or does neither. It returns nothing: failures are logged and
        ' recorded, and RefreshFromQB carries on.
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Currency)
            ' The list-deleted attribute reader is used here instead of GetAttributes, and the
            ' status code checked right after it gates all of the following work.
            GetAttributesListDeleted()

            If gStatusCode = "0" Then

                'Parse the results.
                WalkListDeletedRetQueryRs()

                ' Each deleted entry's ListID goes to DeleteListRecordFromDB for the local
                ' currency table, with _firstTime as the third argument. While _firstTime is True,
                ' the entry's PrintData is also written to the log.
                If gDeleteDeletedRecordsFromDatabase = True Then
                    Dim _firstTime As Boolean = True
                    For Each _d In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, _d.ListID, _firstTime)
                        If _firstTime = True Then
                            glog.LogEntry(gInfo, _d.PrintData, "ListDeleted", False)
                        End If
                    Next
                End If

                ' This switch is independent of the deletion switch above: the same deleted
                ' entries can also be sent to the database, one SendListDeletedRecordsToDatabase
                ' call per entry.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each _d In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_d)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Currency table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try

    End Sub

    '--------------------------------------------------------------------------------------
    'Update To Quickbooks Section
    '--------------------------------------------------------------------------------------
    Public Function UpdateQB() As Boolean
        ' Pushes local changes to QuickBooks. It collects the flagged rows into currencyList, then
        ' dispatches each one on its Operation text: "add", "update" or "refresh". A row with any
        ' other value is skipped but still uses up a request ID. It returns False on cancel or on
        ' an exception outside the per-row loop, and True otherwise, even if some rows failed.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Currency table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Currency table.")
            gRecordSent = 0

            ' Request IDs start at 1 and rise by one per row whether or not the row succeeds, so
            ' three rows get 1, 2 and 3. AddRecords and ModRecords put the ID into the request
            ' header.
            Dim _requestID = 1
            ' Both lists are recreated for each run. Each add or modify that gets past its cancel
            ' check appends one (ListID, xml) pair to each list, so the request and response for a
            ' row sit at the same position.
            gResponseXmlList = New List(Of System.Tuple(Of String, String))
            gRequestXmlList = New List(Of System.Tuple(Of String, String))

            ' This time the list is filled from the database, not QuickBooks. Rows are appended in
            ' three passes (refresh, then update, then add), and that is the order in which they
            ' are processed below.
            currencyList = New List(Of Currency)

            ' A Nothing reader means that pass has no rows. dataReaderObject is one shared field
            ' reused by all three passes, so each reader is closed before the next one is
            ' requested.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _temprecord As New Currency
                    ' The Operation text used for dispatch below, and the UserData copied into
                    ' gUserData, both come from these database rows.
                    _temprecord.SetDataFromDB(dataReaderObject)
                    currencyList.Add(_temprecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _temprecord As New Currency
                    _temprecord.SetDataFromDB(dataReaderObject)
                    currencyList.Add(_temprecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _temprecord As New Currency
                    _temprecord.SetDataFromDB(dataReaderObject)
                    currencyList.Add(_temprecord)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These expected counts are looked up by gCurrentTableNameDB, not by TableNameDB, so
            ' that global must name this table before UpdateQB runs. They are the totals that
            ' RecordEvent reports against.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' For Each keeps the list instance it started with, so AddRecords, ModRecords and
            ' RefreshRecords can replace currencyList for their write-back without disturbing this
            ' loop.
            For Each _cur In currencyList
                Try
                    ' These two globals carry the current row's ListID and UserData to the
                    ' helpers. The helpers use them for the by-ListID query, for error records,
                    ' and to restore UserData on a written-back record.
                    gIDKEYUpdating = _cur.ListID
                    gUserData = _cur.UserData

                    ' The three tests are separate Ifs, but a row holds a single Operation value,
                    ' so at most one helper runs for it.
                    If _cur.Operation = "add" Then
                        AddRecords(_cur, _requestID)
                    End If

                    If _cur.Operation = "update" Then
                        ModRecords(_cur, _requestID)
                    End If

                    If _cur.Operation = "refresh" Then
                        RefreshRecords(_cur)
                    End If

                    ' The ID is advanced both here and in the Catch, so a row that throws never
                    ' makes the next row reuse its request ID.
                    _requestID = _requestID + 1
                Catch ex As Exception
                    _requestID = _requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Currency table. ListID:" & _cur.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' A per-row exception is logged with the row's ListID and the loop moves on.
                    ' Continue For skips the cancel check below for that row only.
                    Continue For
                End Try

                ' Cancel is checked after every row, so a cancel set while one row is being sent
                ' stops the run before the next request is built.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The trace is saved only when the loop finishes; a cancel return leaves before
            ' reaching it.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Currency table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    '--------------------------------------------------------------------------------------
    'Refresh records to QuickBooks
    '--------------------------------------------------------------------------------------
    Private Sub RefreshRecords(_tempCurrency As Currency)
        ' Re-reads one record from QuickBooks by gIDKEYUpdating, the ListID that UpdateQB set, and
        ' overwrites the local row with it, then marks the row "Refreshed". The _tempCurrency
        ' argument appears only in the exception log.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            'Check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_ListID(TableNameQB, qbTableName.Currency, gIDKEYUpdating)

            GetAttributes(TableNameQB)
            ' Success needs a severity other than "Error" and a non-empty reply, so a warning
            ' severity with a reply still counts as success.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' currencyList is replaced so that SendResponseToDatabase writes only this record.
                ' If the reply held no CurrencyRet, First throws and control lands in the Catch
                ' below.
                currencyList = New List(Of Currency)
                WalkCurrencyQueryRs(currencyList, gResponse)
                ' WalkCurrencyRet reads no UserData element, so a QuickBooks reply never carries
                ' it. Copying the value captured in UpdateQB lets the write keep the row's
                ' UserData column.
                currencyList.First.UserData = gUserData
                SendResponseToDatabase()
                gOperationResult = "Refreshed"
                ' The operation field is set through the ListID read from the reply, which for a
                ' by-ListID query is the row that was asked for.
                SetOperationFieldListID(TableNameDB, currencyList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' A no-match status adds a warning line. The error line and the NewError entry are
                ' written in every failure case, including that one.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Currency is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database Currency Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Currency table. ListID:" & _tempCurrency.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Add Records to QuickBooks
    '--------------------------------------------------------------------------------------
    Private Sub AddRecords(_tempCurrency As Currency, _requestID As Integer)
        ' Sends one new record: validate it, build the header, body and footer into gXmlBuilder,
        ' send, read the add response, log the request/response pair, then write the returned
        ' record back or just mark the row. A build failure or a QuickBooks error always marks the
        ' row "Error", and a written-back success always marks it "Added". A validation failure,
        ' or a success without write-back, marks the row only when gSetOperationFieldToResult is
        ' True.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            'Check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            'This function will check if the data on the table are proper an ready to send to QuickBooks
            Dim _bizRuleException As String = ""
            ' An empty string means the row is fit to send. Any other text is the reason it is
            ' not, and that text is logged as this row's response.
            _bizRuleException = _tempCurrency.CheckBeforeSend_AddRq()
            If _bizRuleException = "" Then

                ' The header, then the body from BuildXml_AddRq, then the footer are built in this
                ' order before gXmlBuilder sends anything. _requestID goes into the header.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'Handle the error if when building QBXML
                ' BuildXml_AddRq has logged and recorded the error; the row is marked as a failed
                ' add and nothing is sent.
                _bizRuleException = _tempCurrency.BuildXml_AddRq
                If _bizRuleException <> "" Then
                    ' Even when the build fails, a pair is logged, holding the request text built
                    ' so far and the build message, so the request and response lists stay
                    ' aligned.
                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, _bizRuleException))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                'Query QuickBooks
                gResponse = gXmlBuilder.NewSendRequest()

                ' The add-response reader is used here instead of GetAttributes, and
                ' gResponseQBError and gStatusSeverity are read straight after it.
                GetAttributesFromAddRs(TableNameQB)

                ' A non-empty QuickBooks error text forces "Error". Otherwise the severity text
                ' itself becomes the provisional result, which the branches below may overwrite
                ' with "Added" or "Error".
                If gResponseQBError <> "" Then
                    gOperationResult = ("Error")
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Put this xml request and response on a list to use on the Logger Class.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gResponse))

                'Handle the error
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded is a running count across rows: with gRecordAddCount at 5, the
                    ' third successful add reports 3 of 5.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'Refresh the record on the database from QuickBooks
                    If gRefreshDatabase = True Then

                        ' The local row is deleted by its ListID before the reply is written, so
                        ' the upsert below inserts the record exactly as QuickBooks returned it.
                        ' The operation field is then set on the ListID taken from the reply.
                        DeleteListRecordFromDB(TableNameDB, _tempCurrency.ListID, False)
                        currencyList = New List(Of Currency)
                        ' The True argument makes the parser look under CurrencyAddRs instead of
                        ' CurrencyQueryRs.
                        WalkCurrencyQueryRs(currencyList, gResponse, True)
                        currencyList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, currencyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                        End If
                    End If

                    'Handle the error
                Else
                    ' Passing gIDKEYUpdating ties the error record to this row's ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Currency. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If


            Else
                'Put this xml request and response with Error on a list to use on the Logger Class.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, _bizRuleException))

                glog.LogEntry(gError, "Currency table. ListID: " & _tempCurrency.ListID & ". Error . " & _bizRuleException, gMyName, False)

                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _bizRuleException, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Currency table. ListID:" & _tempCurrency.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Modify records to QuickBooks
    '--------------------------------------------------------------------------------------
    Private Sub ModRecords(_tempCurrency As Currency, _requestID As Integer)
        ' Sends a modification for one row, following the same steps and result rules as
        ' AddRecords, with one addition. When the reply's status code is 3200, the EditSequence
        ' from that reply replaces the row's value and the request is rebuilt and sent again. On a
        ' QuickBooks error, the row is marked with whatever gOperationResult was set to from the
        ' reply.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            'Check for cancel
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            'This function will check if the data on the table are proper an ready to send to QuickBooks
            Dim _bizRuleException As String = ""
            ' As with the add, an empty string means the row passed validation.
            _bizRuleException = _tempCurrency.CheckBeforeSend_ModRq

            ' The labelled header call just below is the jump target of the retry. Going back
            ' there rebuilds the header with the same _requestID, then the body with the updated
            ' EditSequence, then the footer, without validating again.
            If _bizRuleException = "" Then

                'Handle the error when building QBXML
10:             BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' BuildXml_ModRq has logged and recorded the error; the row is marked as a failed
                ' modify and nothing is sent.
                _bizRuleException = _tempCurrency.BuildXml_ModRq
                If _bizRuleException <> "" Then
                    gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, _bizRuleException))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)

                'Query QuickBooks
                gResponse = gXmlBuilder.NewSendRequest()
                ' The modify-response reader runs here, and the gStatusCode test right after it
                ' decides whether the request is sent again.
                GetAttributesFromModRs(TableNameQB)

                ' On code 3200, the reply is parsed as CurrencyModRs into a throwaway list, and
                ' its first record's EditSequence is copied onto the row before jumping back.
                ' Nothing is logged for the rejected attempt, and the cycle repeats as long as
                ' replies keep returning 3200. A reply with no CurrencyRet makes First throw into
                ' the Catch.
                If gStatusCode = "3200" Then
                    Dim _tempRecordList As New List(Of Currency)
                    WalkCurrencyQueryRs(_tempRecordList, gResponse, False, True)
                    _tempCurrency.EditSequence = _tempRecordList.First.EditSequence
                    GoTo 10
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Put this xml request and response on a list to use on the Logger Class.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gResponse))

                'Handle the error
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' "Updated" is assigned before the write-back branch, so the write-back path
                    ' marks the row with it without assigning it again.
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then

                        ' The modify reply is parsed as CurrencyModRs and upserted. Unlike the
                        ' add, the local row is not deleted first, so when the writer's existence
                        ' check runs it finds the row and updates it in place.
                        currencyList = New List(Of Currency)
                        WalkCurrencyQueryRs(currencyList, gResponse, False, True)
                        currencyList.First.UserData = gUserData
                        SendResponseToDatabase()

                        SetOperationFieldListID(TableNameDB, currencyList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                        End If
                    End If
                    'Handle the error
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Currency. " & gStatusMessage, gMyName, False)

                    ' No "Error" is assigned in this branch; the row is marked with
                    ' gOperationResult as set above from gResponseQBError or the severity.
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'Put this xml request and response with Error on a list to use on the Logger Class.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempCurrency.ListID, _bizRuleException))

                glog.LogEntry(gError, "Currency table. ListID: " & _tempCurrency.ListID & ". Error . " & _bizRuleException, gMyName, False)

                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCurrency.ListID)
                End If
                NewError(TableNameQB, "ModRecords", _bizRuleException, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Currency table. ListID:" & _tempCurrency.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Populate the database with the records from QB.
    '--------------------------------------------------------------------------------------
    Private Sub SendResponseToDatabase()
        ' Writes whatever currencyList holds at the moment, so every caller fills or replaces that
        ' list first. Each writer also reads gRecordSent and gtotalRecord for progress.
        Try
            ' Azure shares the SQL Server path. A DbType not listed writes nothing. The
            ' populate subs catch errors per row, so this Catch only sees failures outside their
            ' loops.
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
            glog.LogEntry(gError, "Error Sending Currency Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each record of currencyList into the Access table through OleDb. It counts rows with
    ''' the same ListID, then builds an UPDATE or INSERT naming only the fields whose text is
    ''' non-empty. Empty fields are left out, so an update never blanks a column and an insert
    ''' leaves that column to its default. A failed row is logged with its SQL and recorded, and the
    ''' loop goes on; a cancel leaves the sub at once.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sqlWhere As String = ""
        Dim sqlString As String = ""
        Dim pt1 As String = ""
        Dim pt2 As String = ""
        ' Declared as Object because ExecuteScalar returns Object. The comparison with 0 below
        ' relies on late binding to handle whatever numeric type the provider returns.
        Dim recordCount As Object = 0

        For Each _curnc In currencyList
            Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The counter is raised before the row is written, so a row that then fails still
                ' counts toward progress.
                gRecordSent = gRecordSent + 1

                'Reset the sqlstring literal to blank for each loop
                sqlString = ""

                RaiseEvent StatusEvent("Sending to database: Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record is in the database already
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count runs only when user data is supported, append mode is empty, or
                    ' the table already had rows. When none of these holds, no query runs; since
                    ' these globals do not change inside the loop, recordCount stays 0 and every
                    ' row is inserted.
                    sqlWhere = "SELECT COUNT(*) FROM [currency] WHERE ListID = @ListID"
                    ' OleDb binds parameters by position, not by name, so each command's
                    ' Parameters must be added in the order their markers appear in the SQL text.
                    ' Here there is only @ListID.
                    commandAccess = New OleDbCommand(sqlWhere, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", _curnc.ListID)
                    recordCount = commandAccess.ExecuteScalar
                End If

                'If the record is there update it
                If recordCount > 0 Then
                    ' The SET list and the parameter collection grow together, field by field. For
                    ' OleDb, the order of the AddWithValue calls must match the order of the SET
                    ' items, and @ListID is added last to match the WHERE at the end.
                    sqlString = "UPDATE [currency] Set "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' Every later SET item begins with a comma and this one does not, so it
                        ' has to stay first in the list. When it is empty, the comma left in front
                        ' is removed before the WHERE.
                        If _curnc.TimeCreated <> "" Then
                            ' Date, Boolean and Decimal columns are converted from the record's
                            ' text at this point. Text that does not parse throws, and the per-row
                            ' Catch logs the row and moves on to the next.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            sqlString = sqlString & "TimeCreated=@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            sqlString = sqlString & ",TimeModified=@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            sqlString = sqlString & ",EditSequence=@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            sqlString = sqlString & ",Name=@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            sqlString = sqlString & ",IsActive=@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            sqlString = sqlString & ",CurrencyCode=@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            sqlString = sqlString & ",ThousandSeparator=@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            sqlString = sqlString & ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            sqlString = sqlString & ",DecimalPlaces=@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            sqlString = sqlString & ",DecimalSeparator=@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            sqlString = sqlString & ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            sqlString = sqlString & ",ExchangeRate=@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            sqlString = sqlString & ",AsOfDate=@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            sqlString = sqlString & ",UserData=@UserData"
                        End If

                        ' Worked case: with TimeCreated empty and only Name set, the text reads
                        ' "UPDATE [currency] Set ,Name=@Name", and this Replace turns it into
                        ' "UPDATE [currency] Set Name=@Name" before the WHERE is appended.
                        sqlString = sqlString.Replace("UPDATE [currency] Set ,", "UPDATE [currency] Set ")
                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            sqlString = sqlString & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlString

                    End With

                    ' The affected-row count is not read. gRowsUpdated goes up once for every
                    ' UPDATE that runs without throwing.
                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' If the record is not on the database it should add it
                    pt1 = ""
                    pt2 = ""
                    ' pt1 collects column names and pt2 the matching markers. ListID comes first
                    ' without a leading comma, so every later ",Column" piece joins onto it, and
                    ' the parameter order matches the marker order that OleDb binds by.
                    sqlString = "INSERT INTO [currency] ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            pt1 += "ListID"
                            pt2 += "@ListID"
                        End If

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            pt1 += ",TimeCreated"
                            pt2 += ",@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            pt1 += ",TimeModified"
                            pt2 += ",@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            pt1 += ",EditSequence"
                            pt2 += ",@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            pt1 += ",Name"
                            pt2 += ",@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            pt1 += ",IsActive"
                            pt2 += ",@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            pt1 += ",CurrencyCode"
                            pt2 += ",@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            pt1 += ",ThousandSeparator"
                            pt2 += ",@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            pt1 += ",ThousandSeparatorGrouping"
                            pt2 += ",@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            pt1 += ",DecimalPlaces"
                            pt2 += ",@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            pt1 += ",DecimalSeparator"
                            pt2 += ",@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            pt1 += ",IsUserDefinedCurrency"
                            pt2 += ",@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            pt1 += ",ExchangeRate"
                            pt2 += ",@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            pt1 += ",AsOfDate"
                            pt2 += ",@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            pt1 += ",UserData"
                            pt2 += ",@UserData"
                        End If

                        ' Worked case: with ListID, Name and IsActive set, this gives "INSERT INTO
                        ' [currency] ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                        sqlString = sqlString & pt1 & " ) VALUES ( " & pt2 & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The log line includes the SQL text as far as it was built. NewError gets an
                ' empty key here, while the QuickBooks-side errors pass gIDKEYUpdating.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _curnc.ListID & ". " & sqlString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Performs the same upsert as AccessPopulate through SqlClient, and the Azure database type
    ''' also comes here. SqlClient matches parameters by name, so the OleDb ordering rule does not
    ''' apply, though the text is built in the same order. The UPDATE names the table without
    ''' brackets, while the count and the INSERT use [currency].
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sqlWhere As String = ""
        Dim sqlString As String = ""
        Dim pt1 As String = ""
        Dim pt2 As String = ""
        Dim recordCount As Object = 0

        For Each _curnc In currencyList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1

                'Reset the sqlstring literal to blank for each loop
                sqlString = ""

                RaiseEvent StatusEvent("Sending to database: Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record is in the database already
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Same existence rule as the Access writer. With SqlClient, COUNT(*) comes
                    ' back as an Integer inside the Object.
                    sqlWhere = "SELECT COUNT(*) FROM [currency] WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sqlWhere, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", _curnc.ListID)
                    recordCount = commandSQL.ExecuteScalar
                End If

                'If the record is there update it
                If recordCount > 0 Then
                    sqlString = "UPDATE currency Set "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            sqlString = sqlString & "TimeCreated=@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            sqlString = sqlString & ",TimeModified=@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            sqlString = sqlString & ",EditSequence=@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            sqlString = sqlString & ",Name=@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            sqlString = sqlString & ",IsActive=@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            sqlString = sqlString & ",CurrencyCode=@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            sqlString = sqlString & ",ThousandSeparator=@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            sqlString = sqlString & ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            sqlString = sqlString & ",DecimalPlaces=@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            sqlString = sqlString & ",DecimalSeparator=@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            sqlString = sqlString & ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            sqlString = sqlString & ",ExchangeRate=@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            sqlString = sqlString & ",AsOfDate=@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            sqlString = sqlString & ",UserData=@UserData"
                        End If

                        ' The search text must match the UPDATE prefix above character for
                        ' character, including the unbracketed table name; otherwise the stray
                        ' comma stays in the statement.
                        sqlString = sqlString.Replace("UPDATE currency Set ,", "UPDATE currency Set ")
                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            sqlString = sqlString & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString

                    End With

                    ' Statement-level failures, such as a conversion error or a constraint
                    ' violation, throw here and are handled by the row's Catch.
                    commandSQL.ExecuteNonQuery()

                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' If the record is not on the database it should add it
                    pt1 = ""
                    pt2 = ""
                    ' The INSERT brackets the table name, unlike this sub's UPDATE. The column and
                    ' marker lists are built exactly as in the Access writer.
                    sqlString = "INSERT INTO [currency] ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            pt1 += "ListID"
                            pt2 += "@ListID"
                        End If

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            pt1 += ",TimeCreated"
                            pt2 += ",@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            pt1 += ",TimeModified"
                            pt2 += ",@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            pt1 += ",EditSequence"
                            pt2 += ",@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            pt1 += ",Name"
                            pt2 += ",@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            pt1 += ",IsActive"
                            pt2 += ",@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            pt1 += ",CurrencyCode"
                            pt2 += ",@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            pt1 += ",ThousandSeparator"
                            pt2 += ",@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            pt1 += ",ThousandSeparatorGrouping"
                            pt2 += ",@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            pt1 += ",DecimalPlaces"
                            pt2 += ",@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            pt1 += ",DecimalSeparator"
                            pt2 += ",@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            pt1 += ",IsUserDefinedCurrency"
                            pt2 += ",@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            pt1 += ",ExchangeRate"
                            pt2 += ",@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            pt1 += ",AsOfDate"
                            pt2 += ",@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            pt1 += ",UserData"
                            pt2 += ",@UserData"
                        End If

                        sqlString = sqlString & pt1 & " ) VALUES ( " & pt2 & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    commandSQL.ExecuteNonQuery()

                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                ' Logged with this provider's wording and recorded with an empty key, and the loop
                ' continues with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _curnc.ListID & ". " & sqlString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Performs the same upsert through the MySQL connector, with the table quoted in backticks in
    ''' every statement. MySqlCommand accepts the @-prefixed names and matches parameters by name.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sqlWhere As String = ""
        Dim sqlString As String = ""
        Dim pt1 As String = ""
        Dim pt2 As String = ""
        Dim recordCount As Object = 0

        For Each _curnc In currencyList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1

                'Reset the sqlstring literal to blank for each loop
                sqlString = ""

                RaiseEvent StatusEvent("Sending to database: Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record is in the database already
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' MySQL returns COUNT(*) as a 64-bit integer, and the late-bound comparison
                    ' with 0 below still compares it as a number.
                    sqlWhere = "SELECT COUNT(*) FROM `currency` WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlWhere, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _curnc.ListID)
                    recordCount = commandMySQL.ExecuteScalar
                End If

                'If the record is there update it
                If recordCount > 0 Then
                    sqlString = "UPDATE `currency` Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            sqlString = sqlString & "TimeCreated=@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            sqlString = sqlString & ",TimeModified=@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            sqlString = sqlString & ",EditSequence=@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            sqlString = sqlString & ",Name=@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            sqlString = sqlString & ",IsActive=@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            sqlString = sqlString & ",CurrencyCode=@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            sqlString = sqlString & ",ThousandSeparator=@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            sqlString = sqlString & ",ThousandSeparatorGrouping=@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            sqlString = sqlString & ",DecimalPlaces=@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            sqlString = sqlString & ",DecimalSeparator=@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            sqlString = sqlString & ",IsUserDefinedCurrency=@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            sqlString = sqlString & ",ExchangeRate=@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            sqlString = sqlString & ",AsOfDate=@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            sqlString = sqlString & ",UserData=@UserData"
                        End If

                        ' Removes the comma that follows "Set " when TimeCreated was empty, as the
                        ' other writers do. The backticks must appear in both strings for the
                        ' match to succeed.
                        sqlString = sqlString.Replace("UPDATE `currency` Set ,", "UPDATE `currency` Set ")
                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            sqlString = sqlString & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString

                    End With

                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' If the record is not on the database it should add it
                    pt1 = ""
                    pt2 = ""
                    ' INSERT text is built the same way as in the other writers, so, for example,
                    ' ListID and Name give "INSERT INTO `currency` ( ListID,Name ) VALUES (
                    ' @ListID,@Name )".
                    sqlString = "INSERT INTO `currency` ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _curnc.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _curnc.ListID)
                            pt1 += "ListID"
                            pt2 += "@ListID"
                        End If

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_curnc.TimeCreated))
                            pt1 += ",TimeCreated"
                            pt2 += ",@TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_curnc.TimeModified))
                            pt1 += ",TimeModified"
                            pt2 += ",@TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _curnc.EditSequence)
                            pt1 += ",EditSequence"
                            pt2 += ",@EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _curnc.Name)
                            pt1 += ",Name"
                            pt2 += ",@Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_curnc.IsActive))
                            pt1 += ",IsActive"
                            pt2 += ",@IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.AddWithValue("@CurrencyCode", _curnc.CurrencyCode)
                            pt1 += ",CurrencyCode"
                            pt2 += ",@CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparator", _curnc.ThousandSeparator)
                            pt1 += ",ThousandSeparator"
                            pt2 += ",@ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.AddWithValue("@ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping)
                            pt1 += ",ThousandSeparatorGrouping"
                            pt2 += ",@ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.AddWithValue("@DecimalPlaces", _curnc.DecimalPlaces)
                            pt1 += ",DecimalPlaces"
                            pt2 += ",@DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.AddWithValue("@DecimalSeparator", _curnc.DecimalSeparator)
                            pt1 += ",DecimalSeparator"
                            pt2 += ",@DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.AddWithValue("@IsUserDefinedCurrency", Convert.ToBoolean(_curnc.IsUserDefinedCurrency))
                            pt1 += ",IsUserDefinedCurrency"
                            pt2 += ",@IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate))
                            pt1 += ",ExchangeRate"
                            pt2 += ",@ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.AddWithValue("@AsOfDate", Convert.ToDateTime(_curnc.AsOfDate))
                            pt1 += ",AsOfDate"
                            pt2 += ",@AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _curnc.UserData)
                            pt1 += ",UserData"
                            pt2 += ",@UserData"
                        End If

                        sqlString = sqlString & pt1 & " ) VALUES ( " & pt2 & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _curnc.ListID & ". " & sqlString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Performs the same upsert for Oracle through its managed client, using ":name" markers and
    ''' OracleParameter objects. OracleCommand binds by position unless BindByName is set, and these
    ''' commands leave it unset, so parameter order must match marker order, as in the Access
    ''' writer. IsActive and IsUserDefinedCurrency are sent as their text here, while the other
    ''' writers convert them to Boolean.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sqlWhere As String = ""
        Dim sqlString As String = ""
        Dim pt1 As String = ""
        Dim pt2 As String = ""
        Dim recordCount As Object = 0

        For Each _curnc In currencyList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1

                'Reset the sqlstring literal to blank for each loop
                sqlString = ""

                RaiseEvent StatusEvent("Sending to database: Currency")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check if the record is in the database already
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Oracle returns COUNT(*) as a Decimal, and the late-bound comparison with 0
                    ' below still compares it as a number.
                    sqlWhere = "SELECT COUNT(*) FROM currency WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlWhere, oConnOracle)
                    ' The parameter name is given without the colon; the colon belongs only in the
                    ' SQL text.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", _curnc.ListID))
                    recordCount = commandOracle.ExecuteScalar
                End If

                'If the record is there update it
                If recordCount > 0 Then
                    sqlString = "UPDATE currency Set "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_curnc.TimeCreated)))
                            sqlString = sqlString & "TimeCreated=:TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_curnc.TimeModified)))
                            sqlString = sqlString & ",TimeModified=:TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _curnc.EditSequence))
                            sqlString = sqlString & ",EditSequence=:EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _curnc.Name))
                            sqlString = sqlString & ",Name=:Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            ' Passed unconverted, so the column receives the record's text exactly
                            ' as it was read from the reply.
                            .Parameters.Add(New OracleParameter("IsActive", _curnc.IsActive))
                            sqlString = sqlString & ",IsActive=:IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyCode", _curnc.CurrencyCode))
                            sqlString = sqlString & ",CurrencyCode=:CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.Add(New OracleParameter("ThousandSeparator", _curnc.ThousandSeparator))
                            sqlString = sqlString & ",ThousandSeparator=:ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.Add(New OracleParameter("ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping))
                            sqlString = sqlString & ",ThousandSeparatorGrouping=:ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.Add(New OracleParameter("DecimalPlaces", _curnc.DecimalPlaces))
                            sqlString = sqlString & ",DecimalPlaces=:DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.Add(New OracleParameter("DecimalSeparator", _curnc.DecimalSeparator))
                            sqlString = sqlString & ",DecimalSeparator=:DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("IsUserDefinedCurrency", _curnc.IsUserDefinedCurrency))
                            sqlString = sqlString & ",IsUserDefinedCurrency=:IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate)))
                            sqlString = sqlString & ",ExchangeRate=:ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.Add(New OracleParameter("AsOfDate", Convert.ToDateTime(_curnc.AsOfDate)))
                            sqlString = sqlString & ",AsOfDate=:AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _curnc.UserData))
                            sqlString = sqlString & ",UserData=:UserData"
                        End If

                        sqlString = sqlString.Replace("UPDATE currency Set ,", "UPDATE currency Set ")
                        If _curnc.ListID <> "" Then
                            ' Added last so it lines up by position with :ListID at the end of the
                            ' WHERE.
                            .Parameters.Add(New OracleParameter("ListID", _curnc.ListID))
                            sqlString = sqlString & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlString

                    End With

                    commandOracle.ExecuteNonQuery()

                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' If the record is not on the database it should add it
                    pt1 = ""
                    pt2 = ""
                    ' ListID again leads both lists, keeping positional binding in step: ListID
                    ' and Name give "INSERT INTO currency ( ListID,Name ) VALUES ( :ListID,:Name
                    ' )".
                    sqlString = "INSERT INTO currency ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _curnc.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _curnc.ListID))
                            pt1 += "ListID"
                            pt2 += ":ListID"
                        End If

                        If _curnc.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_curnc.TimeCreated)))
                            pt1 += ",TimeCreated"
                            pt2 += ",:TimeCreated"
                        End If

                        If _curnc.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_curnc.TimeModified)))
                            pt1 += ",TimeModified"
                            pt2 += ",:TimeModified"
                        End If

                        If _curnc.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _curnc.EditSequence))
                            pt1 += ",EditSequence"
                            pt2 += ",:EditSequence"
                        End If

                        If _curnc.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _curnc.Name))
                            pt1 += ",Name"
                            pt2 += ",:Name"
                        End If

                        If _curnc.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", _curnc.IsActive))
                            pt1 += ",IsActive"
                            pt2 += ",:IsActive"
                        End If

                        If _curnc.CurrencyCode <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyCode", _curnc.CurrencyCode))
                            pt1 += ",CurrencyCode"
                            pt2 += ",:CurrencyCode"
                        End If

                        If _curnc.ThousandSeparator <> "" Then
                            .Parameters.Add(New OracleParameter("ThousandSeparator", _curnc.ThousandSeparator))
                            pt1 += ",ThousandSeparator"
                            pt2 += ",:ThousandSeparator"
                        End If

                        If _curnc.ThousandSeparatorGrouping <> "" Then
                            .Parameters.Add(New OracleParameter("ThousandSeparatorGrouping", _curnc.ThousandSeparatorGrouping))
                            pt1 += ",ThousandSeparatorGrouping"
                            pt2 += ",:ThousandSeparatorGrouping"
                        End If

                        If _curnc.DecimalPlaces <> "" Then
                            .Parameters.Add(New OracleParameter("DecimalPlaces", _curnc.DecimalPlaces))
                            pt1 += ",DecimalPlaces"
                            pt2 += ",:DecimalPlaces"
                        End If

                        If _curnc.DecimalSeparator <> "" Then
                            .Parameters.Add(New OracleParameter("DecimalSeparator", _curnc.DecimalSeparator))
                            pt1 += ",DecimalSeparator"
                            pt2 += ",:DecimalSeparator"
                        End If

                        If _curnc.IsUserDefinedCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("IsUserDefinedCurrency", _curnc.IsUserDefinedCurrency))
                            pt1 += ",IsUserDefinedCurrency"
                            pt2 += ",:IsUserDefinedCurrency"
                        End If

                        If _curnc.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(_curnc.ExchangeRate)))
                            pt1 += ",ExchangeRate"
                            pt2 += ",:ExchangeRate"
                        End If

                        If _curnc.AsOfDate <> "" Then
                            .Parameters.Add(New OracleParameter("AsOfDate", Convert.ToDateTime(_curnc.AsOfDate)))
                            pt1 += ",AsOfDate"
                            pt2 += ",:AsOfDate"
                        End If

                        If _curnc.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _curnc.UserData))
                            pt1 += ",UserData"
                            pt2 += ",:UserData"
                        End If

                        sqlString = sqlString & pt1 & " ) VALUES ( " & pt2 & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    commandOracle.ExecuteNonQuery()

                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & _curnc.ListID & ". " & sqlString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Parses a reply and appends its records to _tempCurrency. ByVal copies only the reference, so
    ''' the records land in the caller's list. It uses _Response when given, else gResponse. It
    ''' picks CurrencyAddRs, CurrencyModRs or CurrencyQueryRs by the flags, with the add flag
    ''' winning if both are set, and stores the first match in gResponseNode. Unless gStatusCode is
    ''' negative, it hands every CurrencyRet to WalkCurrencyRet. Malformed XML or a non-numeric
    ''' gStatusCode throws into the Catch, which logs, records the error, and keeps whatever records
    ''' were already added.
    ''' </summary>
    Private Sub WalkCurrencyQueryRs(ByVal _tempCurrency As List(Of Currency), Optional _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try

            Dim i As Integer = 0
            Dim CurrencyRecordList As XmlNodeList
            Dim CurrencyRecord As XmlNode
            Dim xmlDOMDoc As New XmlDocument

            ' Omitting the response falls back to gResponse, which is how Populate and
            ' RefreshFromQB call it.
            If _Response <> "" Then
                xmlDOMDoc.LoadXml(_Response)
            Else
                xmlDOMDoc.LoadXml(gResponse)
            End If


            If _AddRs Then
                CurrencyRecordList = xmlDOMDoc.GetElementsByTagName("CurrencyAddRs")
            ElseIf _ModRs Then
                CurrencyRecordList = xmlDOMDoc.GetElementsByTagName("CurrencyModRs")
            Else
                CurrencyRecordList = xmlDOMDoc.GetElementsByTagName("CurrencyQueryRs")
            End If

            ' When no element of the chosen name exists, the list is left unchanged and
            ' gResponseNode keeps its earlier value.
            If CurrencyRecordList.Count > 0 Then
                gResponseNode = CurrencyRecordList.Item(0)
                ' A negative code skips parsing. Zero and positive codes, such as the 3200 that
                ' ModRecords handles, go on to read records.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    'Its an error code and do nothing.
                Else
                    ' The leading // makes XPath search from the document root, so every
                    ' CurrencyRet in the whole reply is taken, not only those under gResponseNode.
                    CurrencyRecordList = gResponseNode.SelectNodes("//CurrencyRet")
                    ' Records are appended in document order, which is why the write-back callers
                    ' read the reply's record with First.
                    For i = 0 To CurrencyRecordList.Count - 1 Step 1
                        CurrencyRecord = CurrencyRecordList.Item(i)
                        WalkCurrencyRet(CurrencyRecord, _tempCurrency)
                    Next i
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Currency Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCurrencyQueryRs", ex.Message, "")

        End Try
    End Sub

    ''' <summary>
    ''' Builds one Currency from a CurrencyRet node and appends it. Each child element is optional:
    ''' a missing one leaves that property as the new instance set it, and a present one copies its
    ''' InnerText, with the three date fields passed through DateTimeFromQBToDB. The format fields
    ''' come from the nested CurrencyFormat element. The record is appended only after every field
    ''' is read, so an exception drops the whole record while the caller's loop continues with the
    ''' next node.
    ''' </summary>
    Private Sub WalkCurrencyRet(ByVal currencyRet As XmlNode, _tempCurrency As List(Of Currency))

        Try

            ' A Nothing node returns without adding a record.
            If currencyRet Is Nothing Then
                Exit Sub
            End If

            Dim tempRecord As New Currency
            With tempRecord
                ' ListID =====================================================================================================
                If currencyRet.SelectSingleNode("./ListID") Is Nothing Then

                Else
                    ' ListID is what the database writers look rows up by, and what the write-back
                    ' callers read from First to mark the operation field.
                    .ListID = currencyRet.SelectSingleNode("./ListID").InnerText
                End If
                ' TimeCreated =====================================================================================================
                If currencyRet.SelectSingleNode("./TimeCreated") Is Nothing Then

                Else
                    ' The populate code later passes this text to Convert.ToDateTime, so what
                    ' DateTimeFromQBToDB returns must parse there.
                    .TimeCreated = DateTimeFromQBToDB(currencyRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                ' TimeModified =====================================================================================================
                If currencyRet.SelectSingleNode("./TimeModified") Is Nothing Then

                Else
                    .TimeModified = DateTimeFromQBToDB(currencyRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                ' EditSequence =====================================================================================================
                If currencyRet.SelectSingleNode("./EditSequence") Is Nothing Then

                Else
                    .EditSequence = currencyRet.SelectSingleNode("./EditSequence").InnerText
                End If
                ' Name =====================================================================================================
                If currencyRet.SelectSingleNode("./Name") Is Nothing Then

                Else
                    .Name = currencyRet.SelectSingleNode("./Name").InnerText
                End If
                ' IsActive =====================================================================================================
                If currencyRet.SelectSingleNode("./IsActive") Is Nothing Then

                Else
                    ' Kept as text. The Access, SQL Server and MySQL writers convert it with
                    ' Convert.ToBoolean, while the Oracle writer sends the text as is.
                    .IsActive = currencyRet.SelectSingleNode("./IsActive").InnerText
                End If
                ' CurrencyCode =====================================================================================================
                If currencyRet.SelectSingleNode("./CurrencyCode") Is Nothing Then

                Else
                    .CurrencyCode = currencyRet.SelectSingleNode("./CurrencyCode").InnerText
                End If
                ' ThousandSeparator =====================================================================================================
                If currencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparator") Is Nothing Then

                Else
                    ' The four format fields sit one level down, under CurrencyFormat, so their
                    ' paths include that element.
                    .ThousandSeparator = currencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparator").InnerText
                End If
                ' ThousandSeparatorGrouping =====================================================================================================
                If currencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparatorGrouping") Is Nothing Then

                Else
                    .ThousandSeparatorGrouping = currencyRet.SelectSingleNode("./CurrencyFormat/ThousandSeparatorGrouping").InnerText
                End If
                ' DecimalPlaces =====================================================================================================
                If currencyRet.SelectSingleNode("./CurrencyFormat/DecimalPlaces") Is Nothing Then

                Else
                    .DecimalPlaces = currencyRet.SelectSingleNode("./CurrencyFormat/DecimalPlaces").InnerText
                End If
                ' DecimalSeparator =====================================================================================================
                If currencyRet.SelectSingleNode("./CurrencyFormat/DecimalSeparator") Is Nothing Then

                Else
                    .DecimalSeparator = currencyRet.SelectSingleNode("./CurrencyFormat/DecimalSeparator").InnerText
                End If
                ' IsUserDefinedCurrency =====================================================================================================
                If currencyRet.SelectSingleNode("./IsUserDefinedCurrency") Is Nothing Then

                Else
                    .IsUserDefinedCurrency = currencyRet.SelectSingleNode("./IsUserDefinedCurrency").InnerText
                End If
                ' ExchangeRate =====================================================================================================
                If currencyRet.SelectSingleNode("./ExchangeRate") Is Nothing Then

                Else
                    ' Kept as text here and converted with Convert.ToDecimal only when written to
                    ' the database.
                    .ExchangeRate = currencyRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                ' AsOfDate =====================================================================================================
                If currencyRet.SelectSingleNode("./AsOfDate") Is Nothing Then

                Else
                    ' Passes through the same date conversion as TimeCreated, so its result must
                    ' also parse with Convert.ToDateTime in the writers.
                    .AsOfDate = DateTimeFromQBToDB(currencyRet.SelectSingleNode("./AsOfDate").InnerText)
                End If
            End With
            _tempCurrency.Add(tempRecord)


        Catch ex As Exception
            ' Only the exception message is logged, with no ListID, and NewError gets an empty
            ' key, so the failing node is not identified.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkCurrencyRet", ex.Message, "")
        End Try

    End Sub


End Class
