' Copies PayrollItemWage records from QuickBooks into a database and pushes pending database adds,
' deletes and refreshes back to QuickBooks. Populate and RefreshFromQB send a query, parse each
' PayrollItemWageRet into payrollItemWageList and hand it to the writer for the database type,
' which updates the row with a matching ListID or inserts one. UpdateQB reads pending rows and
' dispatches each by Operation to DeleteRecords, AddRecords or RefreshRecords, which reuse the
' parser and writers for one record. State passes through globals such as gResponse, gStatusCode,
' gCancel and the connection objects, so each step reads what the previous call left.
Imports Enumerations
Imports LSSchedulerServerController
Imports SDKDB10
Imports System.IO
Imports System.Xml

''' <summary>
''' Instance state is limited to the two lists and the three events. Progress counters, responses,
''' status codes, flags and connections are globals shared with the rest of the program, so every
''' method here both reads and changes values that other code sees.
''' </summary>
Public Class PayrollItemWages
    ''' <summary>
    ''' Batch that the database writers iterate. Populate, RefreshFromQB, RefreshRecords and
    ''' AddRecords each replace it with a new list before parsing, so it holds only records from the
    ''' latest response. For the single-record paths it holds one element, which is then read back
    ''' with First().
    ''' </summary>
    Public payrollItemWageList As New List(Of PayrollItemWage)
    ''' <summary>
    ''' Rows read back from the database by UpdateQB, in the order refresh rows, add rows, delete
    ''' rows. Each element carries its Operation text and is handled one at a time; the list is
    ''' rebuilt at the start of every UpdateQB call.
    ''' </summary>
    Public payrollItemWageListToUpd As New List(Of PayrollItemWage)
    ''' <summary>
    ''' TableNameQB names the table in QuickBooks request calls and in NewError entries, and
    ''' TableNameDB names it for the database helper calls. The SQL text in the four writers and the
    ''' XML tag names in the parser spell the name literally, so changing these constants alone does
    ''' not change those statements or tags.
    ''' </summary>
    Public Const TableNameQB As String = "PayrollItemWage"
    Public Const TableNameDB As String = "payrollitemwage"
    Public Const EnumTableName As qbTableName = qbTableName.PayrollItemWage
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    ''' <summary>
    ''' StatusEvent carries progress text; RecordEvent carries a count and its total, which are
    ''' records sent, added or deleted depending on the caller. CancelEvent is raised each time a
    ''' check finds gCancel set, immediately before the method stops.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    ''' <summary>
    ''' Full load of the table. Returns False on cancel, an empty response, status code "-1", a
    ''' failed connection or an exception. Returns True after the writer runs, and also when the
    ''' count or status led to no rows, which only logs a warning. Running the count query first
    ''' lets a count of "0" skip the full query entirely.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating PayrollItemWage Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating PayrollItemWage Table.")
            ' Resetting gRecordSent and replacing the list keeps the counts and rows of an earlier
            ' run out of this one.
            gRecordSent = 0
            payrollItemWageList = New List(Of PayrollItemWage)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between each QuickBooks and database step. Each check raises
            ' CancelEvent and returns False, and whatever was already done, such as a cleared
            ' table, stays as it is.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The count comes back through gRetCount and is compared as text. Any value other than
            ' "0" proceeds to the full query, including text that is not a number.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The outcome of the query is read from gResponse, and after GetAttributes from
                ' gStatusCode and gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse ends the load with False before any parsing, since the walker
                ' would have no XML to load.
                If gResponse = "" Then
                    glog.LogEntry(gError, "PayrollItemWage: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' GetAttributes sets the status read next. Code "-1" fails, "0" parses and writes,
                ' and any other code falls through to the message check further down, which
                ' returns True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "PayrollItemWage: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    ' Called without a response string, so the walker parses gResponse, and
                    ' without the add flag, so it looks for PayrollItemWageQueryRs.
                    WalkPayrollItemWageQueryRs(payrollItemWageList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the total shown by RecordEvent in the writers. gRecordSent
                    ' restarts at 0 because the writers add one per record reached, whether the
                    ' write succeeds or fails.
                    gtotalRecord = payrollItemWageList.Count
                    gRecordSent = 0
                    ' The table is cleared only in "del" mode and only when gTableHasRecords is
                    ' False: recreated with CreateTable when gCreateTablesFromScratch is set,
                    ' otherwise emptied through DeleteRecordFromDB. Example: gAppendData "del",
                    ' from-scratch False and the table flag False take the DeleteRecordFromDB
                    ' branch. Any other gAppendData value keeps the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The connection is opened after the table is cleared and before
                    ' SendResponseToDatabase. The writers use oConnAccess, oConnSQL, oConnMySQL or
                    ' oConnOracle as they find them and never open them themselves.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating PayrollItemWage Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Returns True once the writer finishes even if single records failed, because
                    ' each writer logs a failing record and continues with the next.
                    SendResponseToDatabase()
                    Return True
                Else
                End If
            End If
            ' Reached when the count was "0" or the status code was neither "-1" nor "0". Both
            ' branches return True, so a missing or unsupported table does not fail the run. The
            ' message compared here must match the stored text exactly for the first branch to be
            ' taken.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "PayrollItemWage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate PayrollItemWage Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating PayrollItemWage  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Incremental refresh. Deleted-list handling runs first, then the refresh request, whose
    ''' results are written like a populate but without clearing the table and without calling
    ''' OpenDatabaseConnection here. Unlike Populate, every outcome other than a successful write
    ''' returns False, including the no-match cases that are only logged at info level.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing PayrollItemWage Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing PayrollItemWage Table.")
            gRecordSent = 0
            payrollItemWageList = New List(Of PayrollItemWage)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Runs before the refresh query and catches its own exceptions, so a failure there is
            ' logged and recorded but RefreshFromQB still goes on with its own request.
            HandlesDeletedListFromQB()
            ' No count query precedes the refresh request, unlike Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "PayrollItemWage: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            ' Code "-1" returns False; "0" parses and writes below; any other code skips both and
            ' reaches the message checks.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "PayrollItemWage: " & gStatusMessage, gMyName, False)
                Return False
            Else
            End If
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkPayrollItemWageQueryRs(payrollItemWageList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Existing rows are neither cleared nor recreated on refresh. Each returned record
                ' goes through the writers' ListID count, when that check runs, to become an
                ' update or an insert.
                gtotalRecord = payrollItemWageList.Count
                gRecordSent = 0
                SendResponseToDatabase()
                Return True
            Else
            End If
            ' Two exact messages are treated as nothing to refresh and logged at info level; any
            ' other message is logged as an error. All three paths then return False.
            If (gStatusMessage = "A query request did not find a matching object in QuickBooks") Then
                glog.LogEntry(gInfo, "PayrollItemWage table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
            ElseIf gStatusMessage = "PayrollItemWage table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Refreshing PayrollItemWage table. " & gStatusMessage, gMyName, False)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PayrollItemWage table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Mirrors QuickBooks deletions into the database. After the ListDeleted query and its parse,
    ''' each entry of gListDeletedRetList is removed from this table by ListID when
    ''' gDeleteDeletedRecordsFromDatabase is set, and passed to SendListDeletedRecordsToDatabase
    ''' when gSendDeletedRecordsToDatabase is set. The flags are independent, so both can act on the
    ''' same entry. Nothing happens unless the status code is "0".
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            GetAttributesListDeleted()

            If gStatusCode = "0" Then
                Call WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' mFirstID starts True and is handed to DeleteListRecordFromDB with each
                    ' ListID. The PrintData entry is logged only for iterations where it is still
                    ' True after that call.
                    Dim mFirstID As Boolean = True
                    For Each oListDeletedRet As ListDeletedRet In gListDeletedRetList
                        Call DeleteListRecordFromDB(TableNameDB, oListDeletedRet.ListID, mFirstID)
                        If mFirstID Then
                            glog.LogEntry(gInfo, oListDeletedRet.PrintData(), "ListDeleted", False)
                        End If
                    Next
                End If

                'Send "listdeleted" in here
                If gSendDeletedRecordsToDatabase Then
                    For Each oListDeleted As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(oListDeleted)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB PayrollItemWage table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Pushes database changes to QuickBooks. It loads pending rows, then handles them one by one.
    ''' Returns False on cancel or on an exception outside the per-record loop. Failures of single
    ''' records are logged and the loop continues, so True means the loop finished, not that every
    ''' record succeeded.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. PayrollItemWage table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. PayrollItemWage table.")
            gRecordSent = 0
            ' requestID is the 1-based position in payrollItemWageListToUpd. It is incremented for
            ' every record whatever its operation, and also in the catch, and only AddRecords uses
            ' it. Example: two refresh rows followed by one add give the add requestID 3.
            Dim requestID As Integer = 1
            ' Both XML lists are replaced here so they hold only this run's pairs. The per-record
            ' methods append to them as (ListID, XML) tuples, one request and one response per
            ' attempt.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            payrollItemWageListToUpd = New List(Of PayrollItemWage)
            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The three readers are drained in a fixed order, refresh rows, then add rows, then
            ' delete rows, into one list, and that order is the processing order below. A reader
            ' that is Nothing adds no rows. Each reader is closed before the shared
            ' dataReaderObject is reassigned.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                Do While (dataReaderObject.Read())
                    Dim newPayrollItemWage As New PayrollItemWage()

                    newPayrollItemWage.SetDataFromDB(dataReaderObject)
                    payrollItemWageListToUpd.Add(newPayrollItemWage)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                Do While (dataReaderObject.Read())
                    Dim newPayrollItemWage As New PayrollItemWage()

                    newPayrollItemWage.SetDataFromDB(dataReaderObject)
                    payrollItemWageListToUpd.Add(newPayrollItemWage)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                Do While (dataReaderObject.Read())
                    Dim newPayrollItemWage As New PayrollItemWage()

                    newPayrollItemWage.SetDataFromDB(dataReaderObject)
                    payrollItemWageListToUpd.Add(newPayrollItemWage)
                Loop
                dataReaderObject.Close()
            End If
            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The RecordEvent totals come from the table entry named by gCurrentTableNameDB, not
            ' from TableNameDB, so they match this table only when that global names it.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each tempPayrollItemWage As PayrollItemWage In payrollItemWageListToUpd
                Try
                    ' Set before dispatch because RefreshRecords queries by gIDKEYUpdating and the
                    ' add and refresh paths copy gUserData onto the rewritten record. The NewError
                    ' entries of all three paths also carry gIDKEYUpdating.
                    gIDKEYUpdating = tempPayrollItemWage.ListID
                    gUserData = tempPayrollItemWage.UserData
                    ' Operation is compared with "delete", "add" and "refresh". A row matching
                    ' none of them is skipped but still uses up a requestID.
                    If tempPayrollItemWage.Operation = "delete" Then
                        DeleteRecords(tempPayrollItemWage)
                    End If

                    If tempPayrollItemWage.Operation = "add" Then
                        AddRecords(tempPayrollItemWage, requestID)
                    End If

                    If tempPayrollItemWage.Operation = "refresh" Then
                        RefreshRecords(tempPayrollItemWage)
                    End If

                    requestID += 1

                Catch ex As Exception
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PayrollItemWage table. ListID:" & tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Cancel is checked after each record, so the record in progress finishes first. A
                ' cancel returns before TraceUpdateSave runs.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PayrollItemWage table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Re-reads one record from QuickBooks and rewrites its row. The parsed record gets gUserData
    ''' because the walker never reads UserData from XML, so the value read from the database row is
    ''' written back with it. If the response holds no PayrollItemWageRet, First() throws and the
    ''' catch records the error.
    ''' </summary>
    Private Sub RefreshRecords(_tempPayrollItemWage As PayrollItemWage)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The query uses gIDKEYUpdating, which UpdateQB set to this record's ListID.
            ' _tempPayrollItemWage itself is used only in the error log.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' Success means a severity other than "Error" and a non-empty response. Any other
            ' result logs and records an error but leaves the row's operation field unchanged.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' The list is replaced so the writer sends only this one record.
                payrollItemWageList = New List(Of PayrollItemWage)
                WalkPayrollItemWageQueryRs(payrollItemWageList, gResponse)
                payrollItemWageList.First().UserData = gUserData
                SendResponseToDatabase()

                ' gOperationResult is assigned immediately before each SetOperationFieldListID
                ' call in this class, and that call receives only the table name and a ListID.
                ' Here the ListID comes from the response.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, payrollItemWageList.First().ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "PayrollItemWage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database PayrollItemWage Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. PayrollItemWage table. ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID and, when gRefreshDatabase is set, its row in the
    ''' database. Trial mode returns before any request, without recording an error or touching the
    ''' operation field. Success is status code "0"; only then is gRecordDeleted raised through
    ''' RecordEvent against gRecordDeleteCount.
    ''' </summary>
    Private Sub DeleteRecords(_tempPayrollItemWage As PayrollItemWage)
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

            ' After this call the built request is read back from gXmlBuilder, and the outcome
            ' from gResponse, gResponseQBError and gStatusCode. The pair is appended for every
            ' attempt, with gResponseQBError concatenated to the response text.
            DeleteListRecordFromQB(_tempPayrollItemWage.ListID, TableNameQB)

            gRequestXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gResponse + gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPayrollItemWage.ListID, gMyName, False)

                ' Without gRefreshDatabase the row stays in the database after the QuickBooks
                ' delete, and only a warning is logged.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempPayrollItemWage.ListID, False)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPayrollItemWage.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: PayrollItemWage. Record: " & _tempPayrollItemWage.ListID & ". " & gStatusMessage, gMyName, False)
                ' The failure path marks the row "Error" only when gSetOperationFieldToResult is
                ' set; NewError records the failure either way.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PayrollItemWage table. ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one record to QuickBooks. CheckBeforeSend_AddRq validates first and returns "" when the
    ''' record may be sent. The request is then built as header, carrying _requestID, body and
    ''' footer through gXmlBuilder, and sent with NewSendRequest, whose result becomes gResponse.
    ''' Each outcome, validation failure, build failure, rejection or success, appends one request
    ''' and response pair.
    ''' </summary>
    Private Sub AddRecords(_tempPayrollItemWage As PayrollItemWage, ByVal _requestID As Integer)
        Try
            Dim temp As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            temp = ""
            temp = _tempPayrollItemWage.CheckBeforeSend_AddRq()
            If temp = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result here (the builder has logged and recorded the error) ends
                ' the add. No request is sent, and the row is marked like a rejected add.
                temp = _tempPayrollItemWage.BuildXml_AddRq()
                If temp <> "" Then
                    gRequestXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, temp))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest()

                ' gOperationResult starts as "Error" when QuickBooks error text was captured,
                ' otherwise as the status severity. The branches below overwrite it, except when
                ' the add succeeds with both gRefreshDatabase and gSetOperationFieldToResult
                ' False, where it keeps this value.
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gResponse + gResponseQBError))
                ' gRecordAdded counts only the adds that succeeded, before RecordEvent reports it.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase the row is replaced: the row under the ListID read
                    ' from the database is deleted, then the add response is parsed with the add
                    ' flag, so PayrollItemWageAddRs is read, and written through the writer. The
                    ' delete uses the ListID from the database row, and the operation marker uses
                    ' the ListID parsed from the response.
                    If gRefreshDatabase Then
                        DeleteListRecordFromDB(TableNameDB, _tempPayrollItemWage.ListID, False)

                        payrollItemWageList = New List(Of PayrollItemWage)
                        WalkPayrollItemWageQueryRs(payrollItemWageList, gResponse, True)
                        payrollItemWageList.First().UserData = gUserData
                        SendResponseToDatabase()

                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, payrollItemWageList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                        End If
                    End If
                Else
                    ' A rejected add always marks the row "Error", whatever
                    ' gSetOperationFieldToResult says.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: PayrollItemWage. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failure sends nothing. The validation message takes the response
                ' slot, and the row is marked "Error" only under gSetOperationFieldToResult.
                gRequestXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(_tempPayrollItemWage.ListID, temp))
                glog.LogEntry(gError, "PayrollItemWage table. ListID: " & _tempPayrollItemWage.ListID & ". Error . " & temp, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                End If
                NewError(TableNameQB, "AddRecords", temp, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PayrollItemWage table. ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the writer by database type, and SQL Server and Azure use the SqlClient writer. An
    ''' unknown type writes nothing and logs nothing. Exceptions leaving a writer are only logged
    ''' here and are not passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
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
                Case Else
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending PayrollItemWage Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Upserts each record of payrollItemWageList through OleDb on oConnAccess. A COUNT(*) on
    ''' ListID decides between UPDATE and INSERT, and both are built only from fields whose text is
    ''' not empty, so an UPDATE never blanks a stored column and an INSERT leaves omitted columns to
    ''' the table's defaults. A failing record is logged with the statement built so far and
    ''' skipped. Cancel returns at once, leaving earlier rows written.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim selectCommand As String = ""
        Dim insertCommand As String = ""
        Dim FirstFieldFound As String = ""
        Dim OtherFieldFound As String = ""
        ' Object because ExecuteScalar returns the provider's own numeric type; the > 0 test below
        ' relies on late-bound comparison.
        Dim valueCount As Object = 0
        For Each tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent counts every record reached, including ones that later fail, while
                ' gRowsUpdated and gRowsAdded rise only after ExecuteNonQuery returns.
                gRecordSent += 1
                insertCommand = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs when the UserData field is supported, gAppendData is
                ' empty, or the table already has rows. When none holds, no query runs and
                ' valueCount is left as it was, which is 0 unless an earlier record's query set
                ' it.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords) Then
                    selectCommand = "SELECT COUNT(*) FROM payrollitemwage WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(selectCommand, oConnAccess)
                    ' If() turns a Nothing ListID into "" so the parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(tempPayrollItemWage.ListID, ""))
                    valueCount = commandAccess.ExecuteScalar()
                End If
                If (valueCount > 0) Then
                    insertCommand = "UPDATE payrollitemwage Set "
                    ' OleDb binds parameters by position, not by name, so each AddWithValue must
                    ' come in the same order as its placeholder in the text. That is why @ListID
                    ' is added last, matching the WHERE clause at the end.
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Only TimeCreated is appended without a leading comma, and every later
                        ' field brings its own. When TimeCreated is absent, the comma left at the
                        ' start of the SET list is removed before the WHERE is appended.
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse, which sends this
                            ' record to the catch below and skips it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            insertCommand = insertCommand & "TimeCreated=@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            insertCommand = insertCommand & ",TimeModified=@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            insertCommand = insertCommand & ",EditSequence=@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            insertCommand = insertCommand & ",Name=@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case.
                            ' Other text, such as "1", throws and skips the record.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            insertCommand = insertCommand & ",IsActive=@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            insertCommand = insertCommand & ",WageType=@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            insertCommand = insertCommand & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            insertCommand = insertCommand & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            insertCommand = insertCommand & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and Name and IsActive set, the text is
                        ' "UPDATE payrollitemwage Set ,Name=@Name,IsActive=@IsActive", and this
                        ' Replace turns it into "UPDATE payrollitemwage Set
                        ' Name=@Name,IsActive=@IsActive".
                        insertCommand = insertCommand.Replace("UPDATE payrollitemwage Set ,", "UPDATE payrollitemwage Set ")
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            insertCommand = insertCommand & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    FirstFieldFound = ""
                    OtherFieldFound = ""
                    ' FirstFieldFound collects column names and OtherFieldFound the matching
                    ' placeholders, in the same order as the parameters. ListID is the only field
                    ' added without a leading comma. Example: ListID, Name and IsActive set give
                    ' "INSERT INTO payrollitemwage ( ListID,Name,IsActive ) VALUES (
                    ' @ListID,@Name,@IsActive )".
                    insertCommand = "INSERT INTO payrollitemwage ( "
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            FirstFieldFound = FirstFieldFound + "ListID"
                            OtherFieldFound = OtherFieldFound + "@ListID"
                        End If
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            FirstFieldFound = FirstFieldFound + ",TimeCreated"
                            OtherFieldFound = OtherFieldFound + ",@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            FirstFieldFound = FirstFieldFound + ",TimeModified"
                            OtherFieldFound = OtherFieldFound + ",@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            FirstFieldFound = FirstFieldFound + ",EditSequence"
                            OtherFieldFound = OtherFieldFound + ",@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            FirstFieldFound = FirstFieldFound + ",Name"
                            OtherFieldFound = OtherFieldFound + ",@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            FirstFieldFound = FirstFieldFound + ",IsActive"
                            OtherFieldFound = OtherFieldFound + ",@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            FirstFieldFound = FirstFieldFound + ",WageType"
                            OtherFieldFound = OtherFieldFound + ",@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_ListID"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_FullName"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            FirstFieldFound = FirstFieldFound + ",UserData"
                            OtherFieldFound = OtherFieldFound + ",@UserData"
                        End If
                        insertCommand = insertCommand + FirstFieldFound + " ) VALUES ( " + OtherFieldFound + " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' insertCommand was reset to "" for this record, so the log shows the statement
                ' built so far, or nothing if the count query failed.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & tempPayrollItemWage.ListID & ". " & insertCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same upsert as AccessPopulate, on oConnSQL with SqlClient commands; SendResponseToDatabase
    ''' calls it for both SQL Server and Azure. SqlClient binds parameters by name, so the order of
    ''' the parameter calls is not what pairs them with placeholders here.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim selectCommand As String = ""
        Dim insertCommand As String = ""
        Dim FirstFieldFound As String = ""
        Dim OtherFieldFound As String = ""
        Dim valueCount As Object = 0
        For Each tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                insertCommand = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Same existence rule as the Access writer: the COUNT query runs only under one of
                ' the three conditions.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords) Then
                    selectCommand = "SELECT COUNT(*) FROM payrollitemwage WHERE ListID = @ListID"
                    commandSQL = New System.Data.SqlClient.SqlCommand(selectCommand, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(tempPayrollItemWage.ListID, ""))
                    valueCount = commandSQL.ExecuteScalar()
                End If
                If (valueCount > 0) Then
                    insertCommand = "UPDATE payrollitemwage Set "
                    commandSQL = New System.Data.SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            insertCommand = insertCommand & "TimeCreated=@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            insertCommand = insertCommand & ",TimeModified=@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            insertCommand = insertCommand & ",EditSequence=@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            insertCommand = insertCommand & ",Name=@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            insertCommand = insertCommand & ",IsActive=@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            insertCommand = insertCommand & ",WageType=@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            insertCommand = insertCommand & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            insertCommand = insertCommand & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            insertCommand = insertCommand & ",UserData=@UserData"
                        End If
                        ' Removes the comma left at the start of the SET list when TimeCreated is
                        ' empty, as in the Access writer.
                        insertCommand = insertCommand.Replace("UPDATE payrollitemwage Set ,", "UPDATE payrollitemwage Set ")
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            insertCommand = insertCommand & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    FirstFieldFound = ""
                    OtherFieldFound = ""
                    ' The column list and placeholder list grow together, so the nth column always
                    ' pairs with the nth placeholder.
                    insertCommand = "INSERT INTO payrollitemwage ( "
                    commandSQL = New System.Data.SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            FirstFieldFound = FirstFieldFound + "ListID"
                            OtherFieldFound = OtherFieldFound + "@ListID"
                        End If
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            FirstFieldFound = FirstFieldFound + ",TimeCreated"
                            OtherFieldFound = OtherFieldFound + ",@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            FirstFieldFound = FirstFieldFound + ",TimeModified"
                            OtherFieldFound = OtherFieldFound + ",@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            FirstFieldFound = FirstFieldFound + ",EditSequence"
                            OtherFieldFound = OtherFieldFound + ",@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            FirstFieldFound = FirstFieldFound + ",Name"
                            OtherFieldFound = OtherFieldFound + ",@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            FirstFieldFound = FirstFieldFound + ",IsActive"
                            OtherFieldFound = OtherFieldFound + ",@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            FirstFieldFound = FirstFieldFound + ",WageType"
                            OtherFieldFound = OtherFieldFound + ",@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_ListID"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_FullName"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            FirstFieldFound = FirstFieldFound + ",UserData"
                            OtherFieldFound = OtherFieldFound + ",@UserData"
                        End If
                        insertCommand = insertCommand + FirstFieldFound + " ) VALUES ( " + OtherFieldFound + " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & tempPayrollItemWage.ListID & ". " & insertCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same upsert on oConnMySQL with MySqlClient commands and @-prefixed placeholders. The field
    ''' order, the empty-text rule and the per-record catch match the other writers, so a change to
    ''' the column set has to be made in all four.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim selectCommand As String = ""
        Dim insertCommand As String = ""
        Dim FirstFieldFound As String = ""
        Dim OtherFieldFound As String = ""
        Dim valueCount As Object = 0
        For Each tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                insertCommand = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords) Then
                    selectCommand = "SELECT COUNT(*) FROM payrollitemwage WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(selectCommand, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(tempPayrollItemWage.ListID, ""))
                    valueCount = commandMySQL.ExecuteScalar()
                End If
                If (valueCount > 0) Then
                    insertCommand = "UPDATE payrollitemwage Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            insertCommand = insertCommand & "TimeCreated=@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            insertCommand = insertCommand & ",TimeModified=@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            insertCommand = insertCommand & ",EditSequence=@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            insertCommand = insertCommand & ",Name=@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            insertCommand = insertCommand & ",IsActive=@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            insertCommand = insertCommand & ",WageType=@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            insertCommand = insertCommand & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            insertCommand = insertCommand & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            insertCommand = insertCommand & ",UserData=@UserData"
                        End If
                        insertCommand = insertCommand.Replace("UPDATE payrollitemwage Set ,", "UPDATE payrollitemwage Set ")
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            insertCommand = insertCommand & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    FirstFieldFound = ""
                    OtherFieldFound = ""
                    ' Example with only ListID and WageType set: "INSERT INTO payrollitemwage (
                    ' ListID,WageType ) VALUES ( @ListID,@WageType )".
                    insertCommand = "INSERT INTO payrollitemwage ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempPayrollItemWage.ListID)
                            FirstFieldFound = FirstFieldFound + "ListID"
                            OtherFieldFound = OtherFieldFound + "@ListID"
                        End If
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated))
                            FirstFieldFound = FirstFieldFound + ",TimeCreated"
                            OtherFieldFound = OtherFieldFound + ",@TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified))
                            FirstFieldFound = FirstFieldFound + ",TimeModified"
                            OtherFieldFound = OtherFieldFound + ",@TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempPayrollItemWage.EditSequence)
                            FirstFieldFound = FirstFieldFound + ",EditSequence"
                            OtherFieldFound = OtherFieldFound + ",@EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempPayrollItemWage.Name)
                            FirstFieldFound = FirstFieldFound + ",Name"
                            OtherFieldFound = OtherFieldFound + ",@Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempPayrollItemWage.IsActive))
                            FirstFieldFound = FirstFieldFound + ",IsActive"
                            OtherFieldFound = OtherFieldFound + ",@IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", tempPayrollItemWage.WageType)
                            FirstFieldFound = FirstFieldFound + ",WageType"
                            OtherFieldFound = OtherFieldFound + ",@WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_ListID"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName)
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_FullName"
                            OtherFieldFound = OtherFieldFound + ",@ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempPayrollItemWage.UserData)
                            FirstFieldFound = FirstFieldFound + ",UserData"
                            OtherFieldFound = OtherFieldFound + ",@UserData"
                        End If
                        insertCommand = insertCommand + FirstFieldFound + " ) VALUES ( " + OtherFieldFound + " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & tempPayrollItemWage.ListID & ". " & insertCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same upsert on oConnOracle through ODP.NET. Placeholders use the :name form, and parameters
    ''' are OracleParameter objects whose names carry no colon. BindByName is not set, and ODP.NET
    ''' binds by position by default, so, as with OleDb, parameters are added in placeholder order.
    ''' IsActive is passed as its text here, while the other three writers convert it with
    ''' Convert.ToBoolean.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim selectCommand As String = ""
        Dim insertCommand As String = ""
        Dim FirstFieldFound As String = ""
        Dim OtherFieldFound As String = ""
        Dim valueCount As Object = 0
        For Each tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                insertCommand = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords) Then
                    ' COUNT(*) comes back in Oracle's numeric type; the late-bound > 0 test below
                    ' still compares it as a number.
                    selectCommand = "SELECT COUNT(*) FROM payrollitemwage WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(selectCommand, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(tempPayrollItemWage.ListID, "")))
                    valueCount = commandOracle.ExecuteScalar()
                End If
                If (valueCount > 0) Then
                    insertCommand = "UPDATE payrollitemwage Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated)))
                            insertCommand = insertCommand & "TimeCreated=:TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified)))
                            insertCommand = insertCommand & ",TimeModified=:TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempPayrollItemWage.EditSequence))
                            insertCommand = insertCommand & ",EditSequence=:EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempPayrollItemWage.Name))
                            insertCommand = insertCommand & ",Name=:Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempPayrollItemWage.IsActive))
                            insertCommand = insertCommand & ",IsActive=:IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("WageType", tempPayrollItemWage.WageType))
                            insertCommand = insertCommand & ",WageType=:WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID))
                            insertCommand = insertCommand & ",ExpenseAccountRef_ListID=:ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName))
                            insertCommand = insertCommand & ",ExpenseAccountRef_FullName=:ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempPayrollItemWage.UserData))
                            insertCommand = insertCommand & ",UserData=:UserData"
                        End If
                        insertCommand = insertCommand.Replace("UPDATE payrollitemwage Set ,", "UPDATE payrollitemwage Set ")
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempPayrollItemWage.ListID))
                            ' ListID is added last so that its positional binding lines up with
                            ' the WHERE clause at the end of the text.
                            insertCommand = insertCommand & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    FirstFieldFound = ""
                    OtherFieldFound = ""
                    insertCommand = "INSERT INTO payrollitemwage ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' Example with ListID and Name set: "INSERT INTO payrollitemwage (
                        ' ListID,Name ) VALUES ( :ListID,:Name )", bound in that same order.
                        If tempPayrollItemWage.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", tempPayrollItemWage.ListID))
                            FirstFieldFound = FirstFieldFound + "ListID"
                            OtherFieldFound = OtherFieldFound + ":ListID"
                        End If
                        If tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempPayrollItemWage.TimeCreated)))
                            FirstFieldFound = FirstFieldFound + ",TimeCreated"
                            OtherFieldFound = OtherFieldFound + ",:TimeCreated"
                        End If
                        If tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempPayrollItemWage.TimeModified)))
                            FirstFieldFound = FirstFieldFound + ",TimeModified"
                            OtherFieldFound = OtherFieldFound + ",:TimeModified"
                        End If
                        If tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempPayrollItemWage.EditSequence))
                            FirstFieldFound = FirstFieldFound + ",EditSequence"
                            OtherFieldFound = OtherFieldFound + ",:EditSequence"
                        End If
                        If tempPayrollItemWage.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", tempPayrollItemWage.Name))
                            FirstFieldFound = FirstFieldFound + ",Name"
                            OtherFieldFound = OtherFieldFound + ",:Name"
                        End If
                        If tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", tempPayrollItemWage.IsActive))
                            FirstFieldFound = FirstFieldFound + ",IsActive"
                            OtherFieldFound = OtherFieldFound + ",:IsActive"
                        End If
                        If tempPayrollItemWage.WageType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("WageType", tempPayrollItemWage.WageType))
                            FirstFieldFound = FirstFieldFound + ",WageType"
                            OtherFieldFound = OtherFieldFound + ",:WageType"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_ListID", tempPayrollItemWage.ExpenseAccountRef_ListID))
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_ListID"
                            OtherFieldFound = OtherFieldFound + ",:ExpenseAccountRef_ListID"
                        End If
                        If tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_FullName", tempPayrollItemWage.ExpenseAccountRef_FullName))
                            FirstFieldFound = FirstFieldFound + ",ExpenseAccountRef_FullName"
                            OtherFieldFound = OtherFieldFound + ",:ExpenseAccountRef_FullName"
                        End If
                        If tempPayrollItemWage.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempPayrollItemWage.UserData))
                            FirstFieldFound = FirstFieldFound + ",UserData"
                            OtherFieldFound = OtherFieldFound + ",:UserData"
                        End If
                        insertCommand = insertCommand + FirstFieldFound + " ) VALUES ( " + OtherFieldFound + " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertCommand
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & tempPayrollItemWage.ListID & ". " & insertCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Parses a response into PayrollItemWage objects appended to the given list. It loads
    ''' _Response when given, otherwise gResponse, and selects PayrollItemWageAddRs for add
    ''' responses or PayrollItemWageQueryRs otherwise, storing the first match in gResponseNode.
    ''' Malformed XML or a non-numeric gStatusCode throws into the catch, which logs and returns
    ''' with only the records parsed so far, and callers go on with whatever the list holds.
    ''' </summary>
    Private Sub WalkPayrollItemWageQueryRs(_payrollItemWageList As List(Of PayrollItemWage), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            Dim tmpXMLDoc As New XmlDocument
            If _Response <> "" Then
                tmpXMLDoc.LoadXml(_Response)
            Else
                tmpXMLDoc.LoadXml(gResponse)
            End If
            Dim responseList As XmlNodeList
            If _AddRs = True Then
                responseList = tmpXMLDoc.GetElementsByTagName("PayrollItemWageAddRs")
            Else
                responseList = tmpXMLDoc.GetElementsByTagName("PayrollItemWageQueryRs")
            End If
            ' With no matching response element nothing is added and the list stays as it was.
            If responseList.Count > 0 Then
                gResponseNode = responseList.Item(0)
                'Check the status Code of the response, 0 = the request was successful
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Return
                End If
                Dim PayrollItemWageRetNodeList As XmlNodeList
                ' A path starting with // searches the whole document from its root rather than
                ' only under gResponseNode, so every PayrollItemWageRet in the loaded XML is
                ' collected.
                PayrollItemWageRetNodeList = gResponseNode.SelectNodes("//PayrollItemWageRet")
                For i As Integer = 0 To PayrollItemWageRetNodeList.Count - 1
                    Dim PayrollItemWageRetNode As XmlNode
                    PayrollItemWageRetNode = PayrollItemWageRetNodeList.Item(i)
                    WalkPayrollItemWageRet(PayrollItemWageRetNode, _payrollItemWageList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PayrollItemWage Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemWageQueryRs", ex.Message, "")
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Maps one PayrollItemWageRet element onto a new PayrollItemWage and appends it. A field is
    ''' copied only when its child element exists, so an absent element leaves the property at its
    ''' initial value. The writers treat that the same as "" because VB string comparison counts
    ''' Nothing as empty. UserData and Operation are never read here, and an exception skips only
    ''' this element.
    ''' </summary>
    Private Sub WalkPayrollItemWageRet(PayrollItemWageRet As XmlNode, _payrollItemWageList As List(Of PayrollItemWage))
        Try
            If PayrollItemWageRet Is Nothing Then
                Return
            End If
            Dim newPayrollItemWage As New PayrollItemWage
            With newPayrollItemWage
                ' Each path starts with ./ so it matches only direct children of this Ret element;
                ' every lookup runs twice, once to test and once to read.
                If PayrollItemWageRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    .ListID = PayrollItemWageRet.SelectSingleNode("./ListID").InnerText
                End If
                If PayrollItemWageRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Times pass through DateTimeFromQBToDB before they are stored. The SQL writers later
                    ' read them back with Convert.ToDateTime, so the stored text must stay
                    ' parseable.
                    .TimeCreated = DateTimeFromQBToDB(PayrollItemWageRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If PayrollItemWageRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(PayrollItemWageRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If PayrollItemWageRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = PayrollItemWageRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If PayrollItemWageRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = PayrollItemWageRet.SelectSingleNode("./Name").InnerText
                End If
                If PayrollItemWageRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    ' Kept as the raw text; the Access, SQL Server and MySQL writers later convert
                    ' it with Convert.ToBoolean.
                    .IsActive = PayrollItemWageRet.SelectSingleNode("./IsActive").InnerText
                End If
                If PayrollItemWageRet.SelectSingleNode("./WageType") IsNot Nothing Then
                    .WageType = PayrollItemWageRet.SelectSingleNode("./WageType").InnerText
                End If
                ' ListID and FullName inside ExpenseAccountRef are read only when the
                ' ExpenseAccountRef element exists, each on its own, and are flattened into
                ' ExpenseAccountRef_ListID and ExpenseAccountRef_FullName.
                If PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef") IsNot Nothing Then
                    If PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/ListID") IsNot Nothing Then
                        .ExpenseAccountRef_ListID = PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/ListID").InnerText
                    End If
                    If PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/FullName") IsNot Nothing Then
                        .ExpenseAccountRef_FullName = PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/FullName").InnerText
                    End If
                End If
            End With
            ' The record is appended only after every field was read, so an exception part-way
            ' leaves no half-filled record in the list.
            _payrollItemWageList.Add(newPayrollItemWage)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemWageRet", ex.Message, "")
            Return
        End Try
    End Sub
End Class
