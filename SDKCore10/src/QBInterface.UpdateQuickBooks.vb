Imports System.Threading
Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports SDKCore10.GlobalVariable

Partial Public Class QBInterface
#Region "Private Methods"
    ''' <summary>
    ''' Runs one sync task. It connects to QuickBooks (directly or through a connect thread and a
    ''' watcher thread), opens the database, and runs a refresh and an update per table, then the
    ''' follow-up refreshes. Every exit writes the history, the error list and an email, then closes
    ''' both connections. It raises task, table and status events throughout.
    ''' </summary>
    Private Sub UpdateQuickBooks(_taskName As String, _AccessCode As String)
        ' The variable is declared As Object, so the Start call below is late-bound. The kill
        ' thread is never joined, and it runs alongside the whole task.
        Dim KillQuickBooksTaskThread = New Object
        ' gKillQuickBooksTask is read once, at entry, so changing it while the task runs neither
        ' starts nor stops a kill thread for this run. When it is False, the variable keeps its
        ' plain Object and nothing below touches it again.
        If gKillQuickBooksTask Then
            ' The new Thread replaces the placeholder Object in the same variable.
            ' KillQuickBooksTaskFunction is started without an argument, so anything it uses has
            ' to come from fields or shared state, as with the connect thread below.
            KillQuickBooksTaskThread = New Thread(AddressOf KillQuickBooksTaskFunction)
            KillQuickBooksTaskThread.Start()
        End If

        ' Everything from the start event to the completion event runs inside this Try. Each table
        ' also has its own inner Try, so only failures outside a table handler reach the outer
        ' Catch, such as those in the settings loaders, the follow-up refreshes, the merge or the
        ' final history write. The try_err label sits after End Try and is reached only by GoTo.
        Try
            ''Mark Task ''Sync Running''
            RaiseEvent TaskStartEvent(_taskName)
            ' Both start messages pass gCreateSDKCoreLogFileOnEachTaskRun as the last LogEntry
            ' argument, while every other LogEntry call in this method passes False there. The two
            ' texts differ only in whether they mention refreshing the database.
            If gRefreshDatabase Then
                glog.LogEntry(gInfo, "Starting task: " & _taskName & ". Updating QuickBooks and refreshing the database .", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            Else
                glog.LogEntry(gInfo, "Starting task: " & _taskName & ". Updating QuickBooks.", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            End If
            ' gCancel goes out with each status event, so listeners see the current cancel state
            ' with every message.
            RaiseEvent StatusEvent_StatusEvent("Starting task: " & _taskName & ".", gCancel)

            ' Clearing gAppendData here, on the populated branch in the loop, and before the
            ' follow-up refreshes keeps leftovers from one step out of the next.
            gAppendData = ""

            ''Connect To QB

            glog.LogEntry(gInfo, "Connecting to QuickBooks.", gMyName, False)
            ' From here on, most milestones are reported twice with the same text: once to the log
            ' and once to listeners through StatusEvent.
            RaiseEvent StatusEvent_StatusEvent("Connecting to QuickBooks.", gCancel)
            ' Thread.Start is called with no argument, so ConnectToQuickBooks cannot receive the
            ' access code as a parameter. This assignment must come before the thread starts,
            ' because the shared field is the only route for the code.
            AccessCodeRet = _AccessCode
            ' The setting picks how the connection is made. On the threaded branch, success is
            ' read from gConnected after both threads end. On the direct branch, success is the
            ' Boolean that ConnectToQB returns.
            If gSetWaitingToConnectToQuickBooksThread Then
                ' Both the waiting thread and the connect thread are joined below, so gConnected
                ' is read only once the connect attempt has finished.
                Dim threadConnectToQB = New Thread(AddressOf ConnectToQuickBooks)
                ' The connect thread is started first, so the connect attempt and the waiting
                ' thread run at the same time while this thread blocks in the two Join calls.
                threadConnectToQB.Start()
                ' The connect thread lives in a local, but the waiting thread is kept in a field
                ' of the class, so other members of the class can reach it while it runs.
                WaitingToConnectToQuickBooksThread = New Thread(AddressOf WaitingToConnectToQuickBooks)
                WaitingToConnectToQuickBooksThread.Start()
                ' Join is called without a timeout, so this method waits as long as the waiting
                ' thread runs, and then as long as the connect thread still needs.
                WaitingToConnectToQuickBooksThread.Join()
                threadConnectToQB.Join()
                ' The threaded path overwrites gConnectionErrorMessage with a fixed text and,
                ' unlike the direct path, does not call NewError.
                If Not gConnected Then
                    ' The fixed text replaces whatever detail the connect thread left in
                    ' gConnectionErrorMessage. The log line below therefore reads "Error
                    ' connecting to QuickBooks. Error connecting to QuickBooks.", because it joins
                    ' the same text to itself.
                    gConnectionErrorMessage = "Error connecting to QuickBooks."
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)
                    ' The code at try_err logs gStatusMessage, puts it in the error email and
                    ' passes it in TaskErrorEvent, so this assignment supplies the text for all
                    ' three on this path.
                    gStatusMessage = gConnectionErrorMessage
                    ' A GoTo out of the Try block skips the Catch and goes straight to the cleanup
                    ' at try_err. That cleanup closes both connections, even though the database
                    ' connection has not been opened yet at this point.
                    GoTo try_err
                End If
            Else
                ' The direct path passes the company file path explicitly, while the threaded path
                ' relies only on shared state.
                If Not ConnectToQB(_AccessCode, gTask.CompanyFilePath) Then
                    ' On the direct path, gConnectionErrorMessage is left as ConnectToQB set it.
                    ' Its detail reaches the log here and, through gStatusMessage, reaches the
                    ' error email and the error event at try_err.
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)
                    gStatusMessage = gConnectionErrorMessage
                    ' NewError receives the task name as its first argument, where the per-table
                    ' Catch passes a table display name. Because this call comes before the jump,
                    ' it runs before the SendErrorListToDatabase call at try_err.
                    NewError(_taskName, "Method: UpdateQuickBooks", gStatusMessage, "")
                    GoTo try_err
                End If
            End If

            ' Each connect branch reaches this point only on success, because each failure branch
            ' leaves with GoTo try_err.
            glog.LogEntry(gInfo, "Connected To QuickBooks.", gMyName, False)
            RaiseEvent StatusEvent_StatusEvent("Connected To QuickBooks.", gCancel)

            ' From here on, gRefreshDatabase follows only the task's operation. Every refresh
            ' branch in the table loop and every follow-up refresh after the loop reads this
            ' value. The start-of-task log above read the flag before this point, so it shows
            ' whatever value the flag had on entry.
            If (gTask.Operation) = TaskOperation.RefreshDatabaseAndUpdateQuickBooks Then
                ' For example, a task whose operation is a plain update gets False here. No
                ' RefreshFromQB call, no terms Populate and none of the follow-up refreshes then
                ' run, even if gRefreshDatabase was True when the task started.
                gRefreshDatabase = True
            Else
                gRefreshDatabase = False
            End If

            ' The loop tests InsertCount, UpdateCount, DeleteCount and RefreshCount for each table
            ' by reading them from gTableList, which this call receives together with the schema.
            ' In this method the call runs before OpenDatabaseConnection, and it is made as a
            ' statement.
            GetAddUpdateDeleteRecordCount(gTableList, gDatabaseSchema)

            ''DB Connection
            If OpenDatabaseConnection() = False Then
                ' A failed open goes to the same cleanup as a failed connect. gStatusMessage is
                ' not set on this path before the jump.
                GoTo try_err
            End If
            'sync company preferences that contain info on inventory status which is required to use inventory
            GetCompanyPreferences()
            ' GetCompanyPreferences, GetQuickBooksSetting and GetDataExtDefFromQB run in this
            ' order after the database opens and before the first table. They are called as
            ' statements, so only an exception from one of them can stop the task here, and that
            ' exception goes to the outer Catch.
            GetQuickBooksSetting()
            GetDataExtDefFromQB()
            ' _RunQB is declared once, before the loop. Every table that reaches the count test
            ' assigns it in one branch or the other, so no table sees the previous table's value.
            Dim _RunQB As Boolean = False
            ' When ListMerge is the only table, the whole table loop and the follow-up refreshes
            ' are bypassed. The jump lands at skip1, where the same condition is tested again and
            ' the merge runs.
            If gTask.Tables.Contains("ListMerge") And gTask.Tables.Count = 1 Then
                ' Besides the table loop, this jump passes over the task start time and the first
                ' task history row. On this path the only task-level history row is the one
                ' written near the end, and its three totals are zero because the loop never adds
                ' to them.
                GoTo skip1
            End If
            ' The task start time is taken after connecting and loading settings, so connection
            ' time is not counted. On the ListMerge-only path this assignment is skipped.
            gTaskStartTime = Date.Now
            ' These accumulate gRowsAdded, gRowsUpdated and gRowsDeleted over all tables and
            ' become the totals in the final task history row. For example, two tables that each
            ' added 3 and 2 rows give totalRowsAdded = 5. Tables skipped by Continue For add nothing.
            Dim totalRowsAdded = 0, totalRowsUpdated = 0, totalRowsDeleted = 0
            If gRefreshDatabase Then
                glog.LogEntry(gInfo, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
            End If
            ''Task History
            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, "", gTaskStartTime.ToString, "", gTaskStartTime.ToString)

            ' _TableName is declared before the loop and serves as its control variable. Each pass
            ' takes the next entry of gTask.Tables, so a name listed twice runs that table's
            ' handler twice.
            Dim _TableName As String
            ' The table loop runs one handler per table name, in the order of gTask.Tables. An
            ' exception inside the inner Try skips the rest of that table, including its history
            ' rows, report line and cancel check, and moves to the next name.
            For Each _TableName In gTask.Tables
                ' The inner Try wraps only the per-table setup and the case dispatch. The status
                ' text, history rows, totals, report line and cancel check come after its End Try,
                ' so an exception there goes to the outer Catch and ends the whole task rather
                ' than just this table.
                Try
                    ' These counters and lists are globals shared with the table handlers.
                    ' Resetting them here keeps one table's history row, report line and task
                    ' totals from carrying the previous table's numbers, and resetting the two
                    ' result flags keeps a table that takes no branch from reporting the last one's.
                    gTaskOperationResponse = False
                    ' The refresh flag starts each table at False, so it becomes True only when a
                    ' RefreshFromQB call for this table returns True.
                    gTaskOperationRefreshWhileUpdating = False
                    gRowsAdded = 0
                    gRowsUpdated = 0
                    gRowsDeleted = 0

                    ' If these kept the previous table's values, a table whose UpdateQB succeeded
                    ' without touching a record would still pass the non-zero test for the push
                    ' history row. It would then get a row carrying the earlier table's numbers.
                    gRecordAdded = 0
                    gRecordUpdated = 0
                    gRecordDeleted = 0
                    ' gTraceFileCount and the four totals whose names end in Count are not read
                    ' anywhere in this method. Zeroing them here gives each table handler a fresh
                    ' start.
                    gTraceFileCount = 0
                    gRecordDeleteCount = 0
                    gRecordAddCount = 0
                    gRecordUpdateCount = 0
                    gRecordToSendTotal = 0
                    ' gResponse and gResponseQBError are cleared so the next handler does not see
                    ' text from the previous table's exchange. Neither is read in this method.
                    gResponse = ""
                    gResponseQBError = ""
                    ' gIDKEYUpdating is cleared at the start of each table, as well as on every
                    ' exit path of the task.
                    gIDKEYUpdating = ""
                    ' New lists are created instead of clearing the old ones. Any reference still
                    ' held to the previous table's lists keeps seeing that table's entries, while
                    ' this table starts with empty ones.
                    gIDKEYListFromComputer = New List(Of String)
                    gIDKEYListFromDatabase = New List(Of String)
                    ' Both names come from gTableList, looked up by the display name from
                    ' gTask.Tables. Any exception from the lookup is caught by the inner Catch.
                    gCurrentTableNameDB = gTableList.GetTableByName(_TableName).TableNameDB
                    ' gCurrentTableNameQB is the name that the status search compares with
                    ' gErrorList entries, and the name shown in this table's report line.
                    gCurrentTableNameQB = gTableList.GetTableByName(_TableName).TableNameQB

                    ' A table with nothing pending in any of the four counts is not pushed, but it
                    ' is still refreshed below when a refresh applies. RefreshCount alone being
                    ' non-zero is enough to run UpdateQB.
                    If gTableList.GetTableByName(_TableName).InsertCount = 0 And gTableList.GetTableByName(_TableName).UpdateCount = 0 And gTableList.GetTableByName(_TableName).DeleteCount = 0 And gTableList.GetTableByName(_TableName).RefreshCount = 0 Then
                        ' This line is logged even when a refresh will still run for the table
                        ' further down.
                        glog.LogEntry(gInfo, "No update operation found for this table: " & _TableName, gMyName, False)
                        ' With _RunQB False, no case calls UpdateQB, so gTaskOperationResponse
                        ' keeps its reset value of False. The status text then depends only on
                        ' whether gErrorList already holds an UpdateQB entry for this table.
                        _RunQB = False
                    Else
                        _RunQB = True
                    End If

                    ' The history and latest-date lookups use the database name, made plural for
                    ' three tables: "check" becomes "checks", "transaction" becomes
                    ' "transactions", and "currency" becomes "currencies". Every other name is
                    ' used as it stands. The same mapping is repeated before both history writes
                    ' below, and all three copies must stay in step.
                    Dim _currentTableNameDBLatestDatetime = gCurrentTableNameDB
                    If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                        _currentTableNameDBLatestDatetime = _currentTableNameDBLatestDatetime & "s"
                    ElseIf gCurrentTableNameDB = "currency" Then
                        _currentTableNameDBLatestDatetime = "currencies"
                    End If

                    ' GetLatestDateModifiedTable receives the mapped name, for example "checks"
                    ' for a database name of "check". The code then tests gLatestDatetime, so this
                    ' lookup must finish before the Date.MinValue check below.
                    GetLatestDateModifiedTable(_currentTableNameDBLatestDatetime)

                    ' The connection is rechecked on every table. If one reconnect attempt fails,
                    ' this table is skipped, and the next table will try again.
                    If gConnectionOpen = False Then
                        glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open.", gMyName, False)
                        glog.LogEntry(gInfo, "IxlaTraDesktop will try to reconnect to the database: " & gDatabaseSchema.DbName, gMyName, False)
                        ' OpenDatabaseConnection is the same call used before the loop. A True
                        ' result lets this table carry on as if the connection had never dropped.
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open. Table: " & _currentTableNameDBLatestDatetime & " didn't run because IxlaTra Desktop cannot connect to the database", gMyName, False)
                            ' This Continue For skips TableEvent, the handler, the report line and
                            ' the cancel check for this table, so a cancel request waits until a
                            ' later table finishes.
                            Continue For
                        End If
                    End If

                    ' Date.MinValue means no latest modified date was found for the table.
                    If gLatestDatetime = Date.MinValue Then
                        ' This branch sets only gLatestDatetimeFound to False. Every refresh call
                        ' in the cases tests that flag, so with no date found the table can still
                        ' be pushed but not refreshed. The two terms cases are the exception: they
                        ' call Populate instead.
                        glog.LogEntry(gInfo, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                        gLatestDatetimeFound = False
                    Else
                        ' These values are written to the shared gTask, not to a copy for this
                        ' table. They therefore stay in effect for every later table in the loop,
                        ' including tables that take the branch above.
                        gTask.DateMacro = qbDateMacro.All
                        gTask.FromDate = ""
                        gTask.ToDate = ""
                        ' gLatestDatetimeFound is assigned on both branches for each table, so
                        ' unlike the gTask values above it never carries over from one table to
                        ' the next.
                        gLatestDatetimeFound = True
                        gAppendData = ""
                    End If

                    ' The batch size is reapplied from configuration on every table, overriding
                    ' any value a previous handler may have written to gTask.
                    gTask.AmountRecordsPerQuery = gLSConfig.QuantityOfRecordsToRqPerQuery
                    ' CheckIfTableHasRecords runs after the connection check and the date lookup
                    ' and before the handler. Nothing in this method reads a result from it.
                    CheckIfTableHasRecords()
                    ' The table start time is taken after all the per-table checks, so the span
                    ' written to history covers only TableEvent and the handler.
                    gTableStartTime = Date.Now
                    ' TableEvent is raised before the case dispatch, so it fires even for names
                    ' that Case Else skips.
                    RaiseEvent TableEvent(_TableName)
                    ' Most cases follow the same pattern. If a refresh applies, the table is
                    ' refreshed when a populate record exists; otherwise a warning is logged. Then
                    ' pending changes are pushed when _RunQB is set. The case labels are the
                    ' display names held in gTask.Tables, and they must match those strings
                    ' exactly.
                    Select Case _TableName
                        ' Trace for a refresh task with a populate record found and two pending
                        ' inserts. RefreshFromQB runs first, and its Boolean becomes the refresh
                        ' flag. UpdateQB then runs because _RunQB is True, and its Boolean becomes
                        ' the update flag. The status text and both history rows below are built
                        ' from those two flags.
                        Case "Class"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    ' The Boolean from RefreshFromQB is stored as it is, replacing
                                    ' the reset value. Nothing else in the case changes it
                                    ' afterwards.
                                    gTaskOperationRefreshWhileUpdating = _class.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                ' The Boolean from UpdateQB is the only thing that sets
                                ' gTaskOperationResponse for this table. It decides whether
                                ' "Update Success" appears and whether a push history row can be
                                ' written.
                                gTaskOperationResponse = _class.UpdateQB
                            End If
                        ' Trace for an update-only task. gRefreshDatabase is False, so only
                        ' UpdateQB runs. If it returns True and gErrorList holds no "Refreshing"
                        ' entry for this table, the status text is just "Update Success", and the
                        ' refresh flag stays at its reset value of False.
                        Case "Vendor Type"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = vendorType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = vendorType.UpdateQB
                            End If
                        ' Trace for a refresh task where no populate record was found. The warning
                        ' is logged and RefreshFromQB is not called. UpdateQB still runs when
                        ' something is pending, so only the push history row can be written for
                        ' this table.
                        Case "Inventory Site"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = inventorySite.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = inventorySite.UpdateQB
                            End If
                        ' Trace with no refresh and all four counts at zero. Neither call runs and
                        ' both flags stay False. No history row is written, but the report line
                        ' still goes out with all three row counts at 0.
                        Case "Billing Rate"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = billingRate.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = billingRate.UpdateQB
                            End If
                        ' Trace where UpdateQB returns True and a refresh returns True with 4 rows
                        ' updated. The status text becomes "Update Success.Refresh Success", and
                        ' the refresh history row carries 0, 4, 0.
                        Case "Unit Of Measure Set"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = unitOfMeasureSet.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = unitOfMeasureSet.UpdateQB
                            End If
                        ' The special "currencies" mapping applies here only when the database
                        ' name from gTableList is exactly "currency". The case label is matched
                        ' against the display name, not the database name.
                        Case "Currency"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = currency.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = currency.UpdateQB
                            End If
                        ' Labels are compared as whole strings, so "Vehicle" does not catch
                        ' "Vehicle Mileage", which has its own case further down.
                        Case "Vehicle"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = vehicle.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = vehicle.UpdateQB
                            End If
                        ' If RefreshFromQB throws here, the inner Catch skips the rest of the
                        ' case, so UpdateQB for this table does not run in this pass either.
                        Case "Price Level"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = priceLevel.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = priceLevel.UpdateQB
                            End If
                        Case "To Do"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = toDo.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = toDo.UpdateQB
                            End If
                        ' Trace for a push without refresh, where UpdateQB returns True and leaves
                        ' gRecordAdded at 2. A push history row with 2, 0, 0 is written, while
                        ' this table's report line shows 0 rows added because it reads the gRows
                        ' counters.
                        Case "Ship Method"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = shipMethod.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = shipMethod.UpdateQB
                            End If
                        Case "Sales Rep"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = salesRep.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = salesRep.UpdateQB
                            End If
                        Case "Sales Tax Code"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = salesTaxCode.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = salesTaxCode.UpdateQB
                            End If
                        Case "Payment Method"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = paymentMethod.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = paymentMethod.UpdateQB
                            End If
                        Case "Payroll Item Wage"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = payrollItemWage.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = payrollItemWage.UpdateQB
                            End If
                        Case "Other Name"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = otherName.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = otherName.UpdateQB
                            End If
                        Case "Customer Type"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = customerType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = customerType.UpdateQB
                            End If
                        Case "Customer Message"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = customerMsg.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = customerMsg.UpdateQB
                            End If
                        Case "Job Type"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = jobType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = jobType.UpdateQB
                            End If
                        ' Standard Terms and Date Driven Terms both go through the same terms
                        ' handler. When no populate record exists they run terms.Populate instead
                        ' of only logging a warning. The status and history code below reads
                        ' gTaskOperationRefreshWhileUpdating, not
                        ' gTaskOperationPopulateWhileUpdating.
                        Case "Standard Terms"
                            ' If a task lists both "Standard Terms" and "Date Driven Terms", the
                            ' same terms object is called in both passes. Its RefreshFromQB or
                            ' Populate, and its UpdateQB, then run twice, each time with the
                            ' current-name fields set from that label's gTableList entry.
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = terms.RefreshFromQB
                                Else
                                    gTaskOperationPopulateWhileUpdating = terms.Populate
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = terms.UpdateQB
                            End If
                        Case "Date Driven Terms"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = terms.RefreshFromQB
                                Else
                                    gTaskOperationPopulateWhileUpdating = terms.Populate
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = terms.UpdateQB
                            End If
                        Case "Employee"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = employee.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = employee.UpdateQB
                            End If
                        Case "Account"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = account.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = account.UpdateQB
                            End If
                        ' Having "Bill" in gTask.Tables also lets RefreshBill run after the loop,
                        ' provided gTxnBillAppliedToTxnIDKEY has entries by then.
                        Case "Bill"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = bill.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = bill.UpdateQB
                            End If
                        ' Having "Customer" in the task is also what lets RefreshCustomer run
                        ' after the loop, when gCustomerLinkedToInvoice is not empty.
                        Case "Customer"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = customer.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = customer.UpdateQB
                            End If
                        ' Having "Vendor" in the task is also what lets RefreshVendor run after
                        ' the loop, when gVendorLinkedToBill is not empty.
                        Case "Vendor"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = vendor.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = vendor.UpdateQB
                            End If
                        Case "Item Discount"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemDiscount.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemDiscount.UpdateQB
                            End If
                        Case "Item Fixed Asset"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemFixedAsset.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemFixedAsset.UpdateQB
                            End If
                        Case "Item Group"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemGroup.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemGroup.UpdateQB
                            End If
                        ' Either this label or "Item Inventory" in the task lets RefreshInventory
                        ' run after the loop, provided gTxnLineItemIDKEY has entries.
                        Case "Item Inventory Assembly"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemInventoryAssembly.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemInventoryAssembly.UpdateQB
                            End If
                        ' "Item Inventory" and "Item Inventory Assembly" are separate labels, and
                        ' the longer name never falls into this case.
                        Case "Item Inventory"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemInventory.UpdateQB
                            End If
                        Case "Item Non Inventory"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemNonInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemNonInventory.UpdateQB
                            End If
                        Case "Item Other Charge"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemOtherCharge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemOtherCharge.UpdateQB
                            End If
                        Case "Item Payment"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemPayment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemPayment.UpdateQB
                            End If
                        Case "Item Sales Tax Group"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemSalesTaxGroup.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemSalesTaxGroup.UpdateQB
                            End If
                        Case "Item Sales Tax"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemSalesTax.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemSalesTax.UpdateQB
                            End If
                        Case "Item Service"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemService.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemService.UpdateQB
                            End If
                        Case "Item Subtotal"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemSubtotal.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemSubtotal.UpdateQB
                            End If
                        Case "Item Receipt"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = itemReceipt.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = itemReceipt.UpdateQB
                            End If
                        Case "Invoice"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = invoice.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = invoice.UpdateQB
                            End If
                        Case "Credit Memo"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = creditMemo.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = creditMemo.UpdateQB
                            End If
                        Case "Sales Receipt"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = salesReceipt.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = salesReceipt.UpdateQB
                            End If
                        ' This table runs UpdateQB before RefreshFromQB. Every other table
                        ' refreshes first and pushes second.
                        Case "Sales Order"
                            ' With UpdateQB first, an exception from it skips this table's
                            ' refresh. In every other case the order is reversed, so a failing
                            ' refresh skips the push instead.
                            If _RunQB Then
                                gTaskOperationResponse = salesOrder.UpdateQB
                            End If
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = salesOrder.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                        ' Having "Purchase Order" in the task is also required for
                        ' RefreshPurchaseOrder after the loop.
                        Case "Purchase Order"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = purchaseOrder.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = purchaseOrder.UpdateQB
                            End If
                        Case "Estimate"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = estimate.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = estimate.UpdateQB
                            End If
                        Case "Credit Card Credit"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = creditCardCredit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = creditCardCredit.UpdateQB
                            End If
                        Case "Credit Card Charge"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = creditCardCharge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = creditCardCharge.UpdateQB
                            End If
                        ' If this table's database name is exactly "check", its date lookup and
                        ' history rows use "checks".
                        Case "Check"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = check.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = check.UpdateQB
                            End If
                        Case "Receive Payment"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = receivePayment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = receivePayment.UpdateQB
                            End If
                        ' This label contains the word Check, but matching is by the whole string,
                        ' so it reaches only its own case and never the "Check" case.
                        Case "Sales Tax Payment Check"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = salesTaxPaymentCheck.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = salesTaxPaymentCheck.UpdateQB
                            End If
                        Case "Journal Entry"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = journalEntry.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = journalEntry.UpdateQB
                            End If
                        Case "Transfer Inventory"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = transferInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = transferInventory.UpdateQB
                            End If
                        Case "Time Tracking"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = timeTracking.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = timeTracking.UpdateQB
                            End If
                        Case "Transfer"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = transfer.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = transfer.UpdateQB
                            End If
                        Case "Vehicle Mileage"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = vehicleMileage.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = vehicleMileage.UpdateQB
                            End If
                        Case "Vendor Credit"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = vendorCredit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = vendorCredit.UpdateQB
                            End If
                        Case "Inventory Adjustment"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = inventoryAdjustment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = inventoryAdjustment.UpdateQB
                            End If
                        Case "Deposit"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = deposit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = deposit.UpdateQB
                            End If
                        Case "Charge"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = charge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = charge.UpdateQB
                            End If
                        Case "Build Assembly"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = buildAssembly.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = buildAssembly.UpdateQB
                            End If

                        Case "Bill Payment Credit Card"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = billPaymentCreditCard.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = billPaymentCreditCard.UpdateQB
                            End If

                        Case "Bill Payment Check"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = billPaymentCheck.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = billPaymentCheck.UpdateQB
                            End If
                        Case "AR Refund Credit Card"
                            If gRefreshDatabase Then
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationRefreshWhileUpdating = aRRefundCreditCard.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                End If
                            End If
                            If _RunQB Then
                                gTaskOperationResponse = aRRefundCreditCard.UpdateQB
                            End If
                        Case "Workers Comp Code"
                            ' This table is handled only when gSDKDBVer is greater than 5.
                            ' Otherwise neither the refresh nor the update runs for it, but the
                            ' status and history code below still executes.
                            If gSDKDBVer > 5 Then
                                ' For example, with gSDKDBVer equal to 5, neither call runs and
                                ' both flags stay False. The table still gets a report line with
                                ' zeros and still passes the cancel check, unlike a name that
                                ' reaches Case Else.
                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound = True Then
                                        gTaskOperationRefreshWhileUpdating = workersCompCode.RefreshFromQB
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                                If _RunQB Then
                                    gTaskOperationResponse = workersCompCode.UpdateQB
                                End If
                            End If
                        ' Names with no handler, including ListMerge when it is listed with other
                        ' tables, are skipped here. TableEvent has already been raised for them,
                        ' but no report line is added and cancellation is not checked.
                        Case Else
                            ' Continue For leaves the inner Try normally, so the inner Catch is
                            ' not involved and no error entry is created for an unknown name.
                            Continue For
                    End Select
                    ' The end time is set only when a case finished without an exception. Skipped
                    ' tables keep the previous table's end time.
                    gTableEndTime = Date.Now
                Catch ex As Exception
                    ' A failing table is logged and added to the error list, then skipped without a
                    ' history row, report line or cancel check. Only errors outside this inner Try
                    ' reach the outer Catch.
                    glog.LogEntry(gError, ex.Message & ". Table: " & _TableName & ". Method: UpdateQuickBooks", gMyName, False)
                    ' The same display name goes to both the log text and NewError, together with
                    ' the method label and the exception message.
                    NewError(_TableName, "Method: UpdateQuickBooks", ex.Message, "")
                    ' Continuing from the Catch moves straight to the next name, so gTableEndTime
                    ' keeps its earlier value and the totals get nothing from this table.
                    Continue For
                End Try
                ' The status text is built from the two result flags. On success it reads, for
                ' example, "Update Success.Refresh Success". On failure, the failed marker is
                ' added only when gErrorList holds an entry for this table whose TableName equals
                ' gCurrentTableNameQB (the QuickBooks name, not the database name) and whose
                ' FunctionFail matches. Exit For adds at most one such marker of each kind.
                Dim _status = ""
                ' When the update succeeded, gErrorList is not searched for an UpdateQB entry at
                ' all, so an older failure recorded for the same table does not show in the text.
                If gTaskOperationResponse Then
                    _status = "Update Success"
                Else
                    ' gErrorList can hold entries from every table run so far in this task. That
                    ' is why each entry is matched on both the table name and the name of the
                    ' failing step.
                    For Each errorResp In gErrorList
                        If errorResp.TableName = gCurrentTableNameQB Then
                            If errorResp.FunctionFail = "UpdateQB" Then
                                ' Starting from an empty string, a failed update gives ".Update
                                ' Failed" with a leading dot. A refresh success afterwards makes
                                ' it ".Update Failed.Refresh Success".
                                _status = _status & ".Update Failed"
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' The refresh part is appended after the update part, so the update result always
                ' comes first in the text.
                If gTaskOperationRefreshWhileUpdating Then
                    _status = _status & ".Refresh Success"
                Else
                    For Each errorResp In gErrorList
                        If errorResp.TableName = gCurrentTableNameQB Then
                            If errorResp.FunctionFail = "Refreshing" Then
                                _status = _status & ".Refresh Failed"
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' A refresh history row and a TableCompleted event are written only when the
                ' refresh reported success and at least one row was added, updated or deleted. A
                ' refresh that changed nothing leaves no history row.
                If gTaskOperationRefreshWhileUpdating Then
                    ' This test uses the gRows counters, while the push test below uses the
                    ' gRecord counters. For example, a refresh that added 3 rows combined with a
                    ' push that added no records writes only the refresh row.
                    If gRowsAdded <> 0 Or gRowsUpdated <> 0 Or gRowsDeleted <> 0 Then
                        Dim _currentTableNameDBHistory = gCurrentTableNameDB
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                            _currentTableNameDBHistory = _currentTableNameDBHistory & "s"
                        ElseIf gCurrentTableNameDB = "currency" Then
                            _currentTableNameDBHistory = "currencies"
                        End If
                        ' The row uses this table's own start and end times and the description of
                        ' the task's operation. Its name is the mapped database name, not the
                        ' display name or the QuickBooks name.
                        UpdateHistoryTable(_currentTableNameDBHistory, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRowsAdded, gRowsUpdated, gRowsDeleted, _status, gTableStartTime.ToString, gTableEndTime.ToString)
                        Dim _tableCmplStatus As String = ""
                        ' The completion status is looked up by fixed TaskOperation members, chosen
                        ' by whether a populate record was found, rather than by gTask.Operation.
                        If gLatestDatetimeFound Then
                            _tableCmplStatus = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.Refresh)
                        Else
                            _tableCmplStatus = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.Populate)
                        End If
                        ' TableCompleted carries the same mapped name and the same three counts as
                        ' the history row just written.
                        RaiseEvent TableCompleted(_currentTableNameDBHistory, _tableCmplStatus, gRowsAdded, gRowsUpdated, gRowsDeleted)
                    End If
                End If
                ' A push history row is written only when UpdateQB reported success and at least
                ' one QuickBooks record was added, updated or deleted. It counts gRecord values,
                ' while the refresh row above counts gRows values, so a single table can produce
                ' two history rows under the same name.
                If gTaskOperationResponse Then
                    ' The push row reads the gRecord counters that were zeroed at the top of this
                    ' pass, so only records changed during this table's handler can make this test
                    ' True.
                    If gRecordAdded <> 0 Or gRecordUpdated <> 0 Or gRecordDeleted <> 0 Then
                        Dim _currentTableNameDBqbHistory = gCurrentTableNameDB
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                            _currentTableNameDBqbHistory = _currentTableNameDBqbHistory & "s"
                        ElseIf gCurrentTableNameDB = "currency" Then
                            _currentTableNameDBqbHistory = "currencies"
                        End If
                        ' The push row takes the same status text as the refresh row, so both rows
                        ' for one table show the combined update and refresh text.
                        UpdateHistoryTable(_currentTableNameDBqbHistory, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRecordAdded, gRecordUpdated, gRecordDeleted, _status, gTableStartTime.ToString, gTableEndTime.ToString)
                        ' Unlike the refresh event above, this event describes the operation from
                        ' gTask.Operation.
                        RaiseEvent TableCompleted(_currentTableNameDBqbHistory, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRecordAdded, gRecordUpdated, gRecordDeleted)
                    End If
                End If

                ' Only the gRows counters feed the task totals. The gRecord counters from the push
                ' go only into each table's own history row and its TableCompleted event.
                totalRowsAdded = totalRowsAdded + gRowsAdded
                ' These additions run for every table that leaves the inner Try normally. That
                ' includes tables whose handler called neither method, which add zeros.
                totalRowsUpdated = totalRowsUpdated + gRowsUpdated
                totalRowsDeleted = totalRowsDeleted + gRowsDeleted

                ' Each table that completes adds one report line, named with its QuickBooks table
                ' name. The email on every exit path carries these lines.
                gTaskReportList.Add("Table name: " & gCurrentTableNameQB & ". RowsAdded: " & gRowsAdded.ToString & ". RowsUpdated: " & gRowsUpdated.ToString & ". RowsDeleted: " & gRowsDeleted.ToString)

                ' Cancellation is checked only here, after a table has finished and its report
                ' line has been added. A table in progress always runs to the end. A cancel skips
                ' the follow-up refreshes and the final task history update.
                If gCancel Then
                    ' The jump leaves the loop from inside it, so gTaskEndTime is never set on the
                    ' cancel path.
                    GoTo cancelled
                End If
            Next
            ' The task end time is taken before the follow-up refreshes, so their duration is not
            ' counted in the final task history row.
            gTaskEndTime = Date.Now
            ' These follow-up refreshes run once, after every table has been processed, and only
            ' when a refresh applies. Each one requires its collection of linked IDs to be
            ' non-empty. All except RefreshTransactions also require the matching table to be part
            ' of this task.
            If gRefreshDatabase Then
                gAppendData = ""
                ' None of the linked-ID collections tested here is cleared in this method. They
                ' hold whatever they contain when the loop ends.
                If gTxnLineItemIDKEY.Count > 0 Then
                    ' Inventory is refreshed when either of the two inventory item tables is in
                    ' the task.
                    If gTask.Tables.Contains("Item Inventory Assembly") Or gTask.Tables.Contains("Item Inventory") Then
                        ' RefreshInventory, like the other follow-up refreshes, is called as a
                        ' statement. An exception from it ends the task through the outer Catch
                        ' and skips the follow-ups after it.
                        RefreshInventory()
                    End If
                End If
                ' Purchase orders are refreshed when any one of the three linked-ID collections
                ' has entries.
                If gTxnBillLinkedIDKEY.Count > 0 Or gPurchaseOrderTxnIDsLinkedToItemReceipts.Count > 0 Or gPurchaseOrderTxnIDsAppliedFromReceivePayment.Count > 0 Then
                    ' For example, with gTxnBillLinkedIDKEY empty and one ID in
                    ' gPurchaseOrderTxnIDsLinkedToItemReceipts, the outer condition is True.
                    ' RefreshPurchaseOrder then runs only if "Purchase Order" is in the task.
                    If gTask.Tables.Contains("Purchase Order") Then
                        RefreshPurchaseOrder()
                    End If
                End If

                If gTxnBillAppliedToTxnIDKEY.Count > 0 Then
                    If gTask.Tables.Contains("Bill") Then
                        ' The follow-ups always run in the same order: inventory, purchase orders,
                        ' bills, vendors, customers, then transactions.
                        RefreshBill()
                    End If
                End If

                If gVendorLinkedToBill.Count > 0 Then
                    If gTask.Tables.Contains("Vendor") Then
                        RefreshVendor()
                    End If
                End If
                If gCustomerLinkedToInvoice.Count > 0 Then
                    If gTask.Tables.Contains("Customer") Then
                        RefreshCustomer()
                    End If
                End If

                ' Unlike the refreshes above, this one does not check which tables the task
                ' contains.
                If gReceivePaymentListLinkedToInvoice.Count > 0 Or gInvoiceListLinkedToSalesOrder.Count > 0 Then
                    ' One non-empty collection is enough here. For example, an empty
                    ' gReceivePaymentListLinkedToInvoice together with two entries in
                    ' gInvoiceListLinkedToSalesOrder runs RefreshTransactions.
                    RefreshTransactions()
                End If
            End If
skip1:
            ' skip1 is reached in two ways: normally after the loop, and by the ListMerge-only
            ' jump. This repeated test makes the merge run only when ListMerge is the single
            ' table.
            If gTask.Tables.Contains("ListMerge") And gTask.Tables.Count = 1 Then
                ' The merge reuses gTableStartTime and gTableEndTime, the same fields the table
                ' loop writes.
                gTableStartTime = Date.Now
                ' The merge sets its own table start and end times and records its result in
                ' gTaskOperationResponse, just as a table update does.
                gTaskOperationResponse = listMerger.MergeToQB
                gTableEndTime = Date.Now
                ' This _status is a separate local from the one inside the loop, since each is
                ' declared in its own block.
                Dim _status = ""
                If gTaskOperationResponse Then
                    _status = _status & "Update Success"
                Else
                    _status = _status & "Update Failed"
                End If
                ' The merge history row uses the fixed names "ListMerge" and "Merge", rather than
                ' a mapped database name and the enum description used for tables.
                If gTaskOperationResponse Then
                    ' A merge history row is written only on success, with gRecordAdded as the
                    ' added count and zeros for updated and deleted.
                    UpdateHistoryTable("ListMerge", "Merge", gRecordAdded, 0, 0, _status, gTableStartTime.ToString, gTableEndTime.ToString)
                End If
            End If
            ' Clearing gIDKEYUpdating here and on both error paths keeps a finished task from
            ' leaving a record key set.
            gIDKEYUpdating = ""
            ' taskRes feeds only the final task history row. The StatusUpdate text alongside it
            ' differs by ending with ", please!" on the error branch.
            Dim taskRes = ""
            ' The result depends only on whether gErrorList has any entries, not on the per-table
            ' response flags.
            If gErrorList.Count > 0 Then
                StatusUpdate("Completed with errors. Check the error table, please!")
                taskRes = "Completed with errors. Check the error table"
            Else
                StatusUpdate("Completed")
                taskRes = "Completed"
            End If
            ''Task History
            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), totalRowsAdded, totalRowsUpdated, totalRowsDeleted, taskRes, gTaskStartTime.ToString, gTaskEndTime.ToString, gTaskEndTime.ToString)
            ' The summary email carries the per-table report lines gathered in the loop. It is
            ' sent before the error list is saved and before the connections are closed.
            SendEmailNotification(True, False, "", gTaskReportList)
            SendErrorListToDatabase()
            ' On every exit path of this method, the QuickBooks connection is closed before the
            ' database connection.
            CloseQBConnection()
            CloseDatabaseConnection()
            ' The closing message is built after both connections close and uses a fresh Date.Now,
            ' so its time can be later than the end time in the task history row.
            Dim _message = ""
            If gErrorList.Count > 0 Then
                ' For example, the text reads "Completed with errors at: " followed by
                ' Date.Now.ToString in the current culture's format, then the pointer to the error
                ' table and the log file.
                _message = "Completed with errors at: " & Date.Now.ToString & ". Check the error_table/SDKCore.txt, please!"
            Else
                _message = "Completed at: " & Date.Now.ToString
            End If
            ' The completion event is raised only after both connections are closed, so listeners
            ' never see the task as finished while it still holds them.
            RaiseEvent TaskCompletedEvent(_message)
            ' Exit Sub keeps the normal path from running on into the cancelled label.
            Exit Sub
' Reached only by the jump after a table finishes. The follow-up refreshes and the final task
' history update do not run on this path.
cancelled:
            SendErrorListToDatabase()
            gIDKEYUpdating = ""
            ' On this path the status changes to "Cancelled" after the error list is saved and
            ' before the email is sent.
            StatusUpdate("Cancelled")
            ' The cancel email passes False, True and a reason text, the same shape as both error
            ' paths, while the success path passes True, False and an empty text.
            ' Environment.UserName is the account the process runs under.
            SendEmailNotification(False, True, "Cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gTaskReportList)
            glog.LogEntry(gInfo, "Task: " & _taskName & " cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gMyName, False)
            ' gCancel is cleared here so the next task does not start already cancelled. This runs
            ' only on the cancel path.
            gCancel = False
            CloseQBConnection()
            CloseDatabaseConnection()

            ' TaskCancelledEvent carries only the current time as a string, with no task name or
            ' counts.
            RaiseEvent TaskCancelledEvent(Date.Now.ToString)
            ' Exit Sub keeps the cancel path from reaching the Catch block or try_err.
            Exit Sub
        Catch ex As Exception
            SendErrorListToDatabase()
            gIDKEYUpdating = ""
            StatusUpdate("Error")
            ' The email reason joins the task name and ex.Message. gTaskReportList still holds a
            ' line for each table that finished before the failure.
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & ex.Message, gTaskReportList)
            glog.LogEntry(gError, ex.Message & ". Method: UpdateQuickBooks", gMyName, False)
            CloseQBConnection()
            CloseDatabaseConnection()
            ' TaskErrorEvent receives the same text as the email reason.
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & ex.Message)
        End Try
        ' Both exits inside the Try end with Exit Sub, so this line is reached only after the
        ' outer Catch has run. It keeps that path from falling into try_err.
        Exit Sub
try_err:
        ' The error list is written before the database connection is closed. All three exit paths
        ' keep this order.
        SendErrorListToDatabase()
        gIDKEYUpdating = ""
        StatusUpdate("Error")
        ' On the connect failures, gStatusMessage holds the connect error text set just before the
        ' jump.
        glog.LogEntry(gError, gStatusMessage & ". Method: UpdateQuickBooks", gMyName, False)
        ' The email and the error event below both combine the task name with gStatusMessage.
        SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & gStatusMessage, gTaskReportList)
        CloseQBConnection()
        CloseDatabaseConnection()
        ' This is the last step on the try_err path. TaskCompletedEvent and TaskCancelledEvent are
        ' never raised on this path.
        RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & gStatusMessage)
    End Sub
#End Region
End Class
