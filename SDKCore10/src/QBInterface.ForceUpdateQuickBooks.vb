Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports IxlaTra.SDKDB10
Imports SDKCore10.Enumerations
Imports SDKCore10.GlobalVariable


Partial Public Class QBInterface

#Region "Private methods"

    ''' <summary>
    ''' Runs the task named _taskName against the current gTask, which must already be set, since
    ''' its CompanyFilePath, Operation, Tables, Name and DateMacro are read or written here.
    ''' _taskName is used only in events, log and e-mail text and the NewError call; _AccessCode
    ''' goes to ConnectToQB on the direct path and into AccessCodeRet on both paths. The outcome is
    ''' reported through events and shared state, not a return value. GoTo reaches the Cancelled and
    ''' CompletedWithErrors labels at the end, and each block ends in Exit Sub so they never run one
    ''' after another.
    ''' </summary>
    Private Sub ForceUpdateQuickBooks(ByVal _taskName As String, ByVal _AccessCode As String)
        ' The kill thread is started only when gKillQuickBooksTask is set and runs
        ' KillQuickBooksTaskFunction alongside the whole task; this method never joins it, so the
        ' task neither waits for it nor reads a result from it. The variable starts as a plain
        ' Object and holds the Thread only in that case.
        Dim KillQuickBooksTaskThread = New Object
        If gKillQuickBooksTask Then
            KillQuickBooksTaskThread = New Thread(AddressOf KillQuickBooksTaskFunction)
            KillQuickBooksTaskThread.Start()
        End If

        Try

            ' TaskStartEvent is raised before any connection attempt, so a listener sees the start
            ' even when the task then ends in a connect-failure path.
            RaiseEvent TaskStartEvent(_taskName)
            If gRefreshDatabase Then
                glog.LogEntry(gInfo, "Starting task: " & _taskName & ". Updating QuickBooks and refreshing the database .", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            Else
                glog.LogEntry(gInfo, "Starting task: " & _taskName & ". Updating QuickBooks.", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            End If

            ' Each StatusEvent_StatusEvent call passes gCancel along with the message; the same
            ' shared flag is tested after each table to jump to Cancelled.
            RaiseEvent StatusEvent_StatusEvent("Starting task: " & _taskName & ".", gCancel)

            ' gAppendData starts each task empty; it is cleared again for each table that has a
            ' last-modified date and once more before the post-loop refreshes.
            gAppendData = ""

            glog.LogEntry(gInfo, "Connecting to QuickBooks.", gMyName, False)
            RaiseEvent StatusEvent_StatusEvent("Connecting to QuickBooks.", gCancel)

            ' AccessCodeRet is assigned before either connect path runs; the threaded connect
            ' below is started with no argument, while the direct path passes _AccessCode to
            ' ConnectToQB itself.
            AccessCodeRet = _AccessCode

            'Check if the task is being runned thru the Windows Service
            If gSetWaitingToConnectToQuickBooksThread Then
                ' This is the service path. The connect call runs on its own thread while a second
                ' thread waits on it. Both threads are joined, so the outcome is read from
                ' gConnected once the connect attempt has finished.
                Dim ConnectToQuickBooksThread = New Thread(AddressOf ConnectToQuickBooks)
                ConnectToQuickBooksThread.Start()

                ' WaitingToConnectToQuickBooksThread is not declared in this method, so this
                ' thread object is held in state shared by the class rather than only by this
                ' call.
                WaitingToConnectToQuickBooksThread = New Thread(AddressOf WaitingToConnectToQuickBooks)
                WaitingToConnectToQuickBooksThread.Start()
                ' Join blocks this method until the waiting thread ends and then until the connect
                ' thread ends; if ConnectToQuickBooks never returns, the task stays blocked on the
                ' second Join.
                WaitingToConnectToQuickBooksThread.Join()
                ConnectToQuickBooksThread.Join()
                If Not gConnected Then
                    ' This path sets its own fixed message and, unlike the direct path, does not
                    ' call NewError, so the failure reaches the error label through gStatusMessage
                    ' only and is not added to gErrorList.
                    gConnectionErrorMessage = "Error connecting to QuickBooks."
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)
                    gStatusMessage = gConnectionErrorMessage
                    GoTo CompletedWithErrors
                End If
            Else
                ' On the direct path the connect runs on this thread with gTask.CompanyFilePath;
                ' when ConnectToQB returns False, the logged and reported text is whatever
                ' gConnectionErrorMessage holds after the call.
                If Not ConnectToQB(_AccessCode, gTask.CompanyFilePath) Then
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)
                    gStatusMessage = gConnectionErrorMessage
                    ' NewError adds this failure to the error list, which the CompletedWithErrors
                    ' block hands to SendErrorListToDatabase before closing the connections.
                    NewError(_taskName, "Method: ForceUpdateQuickBooks", gStatusMessage, "")
                    GoTo CompletedWithErrors
                End If
            End If

            ' Both connect paths reach this point only when the connection succeeded; every
            ' failure has already jumped to CompletedWithErrors.
            glog.LogEntry(gInfo, "Connected To QuickBooks.", gMyName, False)
            RaiseEvent StatusEvent_StatusEvent("Connected To QuickBooks.", gCancel)

            ' From here on, refresh depends only on the task operation: Update and Refresh turns
            ' it on and every other operation turns it off. The start-of-task log above read
            ' gRefreshDatabase before this assignment.
            If gTask.Operation = TaskOperation.RefreshDatabaseAndUpdateQuickBooks Then
                gRefreshDatabase = True
            Else
                gRefreshDatabase = False
            End If

            ' The loop tests each table's InsertCount, UpdateCount, DeleteCount and RefreshCount
            ' from gTableList after this call, so it has to run before the loop.
            GetAddUpdateDeleteRecordCount(gTableList, gDatabaseSchema)

            ' The database opens only after QuickBooks is connected; on failure the
            ' CompletedWithErrors block still closes the QuickBooks connection opened above and
            ' reports gStatusMessage as it stands after this call.
            If OpenDatabaseConnection() = False Then
                GoTo CompletedWithErrors
            End If

            ' Company preferences, QuickBooks settings and data-extension definitions are loaded
            ' once per task, before any table runs; an exception in any of them skips the loop and
            ' lands in the outer Catch.
            GetCompanyPreferences()

            GetQuickBooksSetting()

            ' get datext def 
            GetDataExtDefFromQB()

            ' canUpdateTable lives outside the loop but is assigned for each table before any case
            ' reads it, so no value carries over from the previous table.
            Dim canUpdateTable As Boolean = False

            ' The totals are set to zero inside the branch below; in the ListMerge-only path they
            ' keep their default of zero for the final task history row.
            Dim TotalNewRowsAdded As Integer
            Dim TotalRowsUpdated As Integer
            Dim TotalRowsDeleted As Integer

            ' A task whose only table is ListMerge skips the whole per-table loop and runs the
            ' merge block further down. With ListMerge plus any other table, for example ListMerge
            ' and Customer, the loop runs, ListMerge falls to Case Else, and the merge block is
            ' not run either, because its test needs a count of 1.
            If gTask.Tables.Contains("ListMerge") And gTask.Tables.Count = 1 Then
                'Skip, we don't need to run this part.
            Else
                ' gTaskStartTime marks the start of the table work, after connecting and loading
                ' settings, and is used in both task history calls.
                gTaskStartTime = Date.Now

                TotalNewRowsAdded = 0
                TotalRowsUpdated = 0
                TotalRowsDeleted = 0
                If gRefreshDatabase Then
                    glog.LogEntry(gInfo, "This task only updates to QuickBooks. Database won't be refreshed",
                                  gMyName, False)
                End If

                ' Writes the task's history with zero counts and an empty status at the start; the
                ' same call on the completed path passes the totals, the final status and
                ' gTaskEndTime for this task name.
                UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, "", gTaskStartTime.ToString, "",
                                              gTaskStartTime.ToString)
                ' Tables run in the order of gTask.Tables, not in the order of the Case labels.
                ' That order matters because gTask.DateMacro, once set to All for one table, stays
                ' set for every later table.
                For Each tableName As String In gTask.Tables
                    ' The per-table Try keeps one failing table from ending the task. Only the
                    ' work inside it is covered, so a throw in the history, totals or report code
                    ' after End Try goes to the outer Catch and ends the task.
                    Try
                        ' Per-table counters and response buffers are reset before each table.
                        ' gRows feeds the refresh-side history row, the TableCompleted events and
                        ' the task totals. gRecord feeds only the update-side history row. The two
                        ' result flags are reset so a table that takes no branch reports nothing.
                        gTaskOperationResponse = False
                        gTaskOperationRefreshWhileUpdating = False
                        gRowsAdded = 0
                        gRowsUpdated = 0
                        gRowsDeleted = 0

                        gRecordAdded = 0
                        gRecordUpdated = 0
                        gRecordDeleted = 0

                        ' The trace count, response buffers and gIDKEYUpdating are also cleared
                        ' per table so no response text or key from the previous table carries
                        ' into this one.
                        gTraceFileCount = 0
                        gResponse = ""
                        gResponseQBError = ""
                        gIDKEYUpdating = ""

                        ' The DB name drives the date lookup and the history and event names,
                        ' while the QB name is what the status search matches against gErrorList
                        ' entries and what the report line shows.
                        gCurrentTableNameDB = gTableList.GetTableByName(tableName).TableNameDB
                        gCurrentTableNameQB = gTableList.GetTableByName(tableName).TableNameQB
                        ' A table with all four counts at zero gets canUpdateTable False, which
                        ' skips UpdateQB only; its refresh branch still runs when refresh is on
                        ' and a date was found. VB's And evaluates all four lookups even after one
                        ' fails.
                        If gTableList.GetTableByName(tableName).InsertCount = 0 And _
                            gTableList.GetTableByName(tableName).UpdateCount = 0 And _
                            gTableList.GetTableByName(tableName).DeleteCount = 0 And _
                            gTableList.GetTableByName(tableName).RefreshCount = 0 Then

                            glog.LogEntry(gInfo, "No update operation found for this table: " & tableName,
                                gMyName, False)
                            canUpdateTable = False
                        Else
                            canUpdateTable = True
                        End If

                        ' Maps the DB name to the name used for the last-modified lookup: check
                        ' becomes checks, transaction becomes transactions, currency becomes
                        ' currencies, and any other name, such as invoice, is passed unchanged.
                        ' The same mapping is repeated for both history rows below.
                        Dim currentTableNameDBLatestDatetime As String = gCurrentTableNameDB ' This allow me to create some logic to 
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then ' the order of the tables be created
                            currentTableNameDBLatestDatetime = currentTableNameDBLatestDatetime & "s" 'Need to add the letter s when gCurrentTableNameDB = check or transaction
                        ElseIf gCurrentTableNameDB = "currency" Then
                            currentTableNameDBLatestDatetime = "currencies"
                        End If
                        ' This call leaves its result in gLatestDatetime, which the MinValue test
                        ' below reads; nothing is returned here.
                        GetLatestDateModifiedTable(currentTableNameDBLatestDatetime)
                        '-- test the DB connection and reconnect if the DB connection was broken

                        If gConnectionOpen = False Then
                            ' The connection check comes after the date lookup, so that lookup
                            ' runs before gConnectionOpen is tested.
                            glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open.", gMyName, False)
                            glog.LogEntry(gInfo, "IxlaTraDesktop will try to reconnect to the database: " & gDatabaseSchema.DbName, gMyName, False)
                            ' One reconnect attempt is made per table. If it fails, Continue For
                            ' leaves the Try and skips this table's history rows, totals, report
                            ' line and cancel check; the next table checks the connection again.
                            Dim DBConectionOkAfterReconect As Boolean = OpenDatabaseConnection() 'Open connection
                            If DBConectionOkAfterReconect = False Then
                                glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open. Table: " & currentTableNameDBLatestDatetime & " didn't run because IxlaTra Desktop cannot connect to the database", gMyName, False)
                                'Skip this table and continue with the next one.
                                Continue For
                            End If
                        End If
                        ' DateTime.MinValue means no modified date was found for the table.
                        If gLatestDatetime = Date.MinValue Then

                            ' With no date, gLatestDatetimeFound becomes False, so each case below
                            ' still runs UpdateQB but logs a warning instead of calling
                            ' RefreshFromQB; gTask.DateMacro and gAppendData are left as they are.
                            glog.LogEntry(gInfo, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. So, IxlaTraDesktop will run a full populate operation on the table.", gMyName, False)
                            gLatestDatetimeFound = False

                        Else
                            ' A known last-modified date turns off the task's date macro and
                            ' clears gAppendData before the table runs. gTask is shared by every
                            ' table in the loop, so once All is set it stays set for all
                            ' later tables too.
                            gTask.DateMacro = qbDateMacro.All
                            ' This flag is tested by each case before refreshing, and it also
                            ' picks the operation name raised with TableCompleted after the table.
                            gLatestDatetimeFound = True
                            gAppendData = ""
                        End If

                        ' use the configuration file the recordToRqPerQuery value
                        gTask.AmountRecordsPerQuery = gLSConfig.QuantityOfRecordsToRqPerQuery
                        ' Runs for every listed name that gets this far, including names that
                        ' later fall to Case Else.
                        CheckIfTableHasRecords()

                        ' TableEvent is raised before the Select, so listeners hear about a table
                        ' even when it then falls to Case Else and is skipped.
                        RaiseEvent TableEvent(tableName)
                        ' gTableStartTime and gTableEndTime bound only the UpdateQB and
                        ' RefreshFromQB work, and both per-table history rows use them.
                        gTableStartTime = Date.Now
                        ' Each case follows one pattern: UpdateQB when canUpdateTable is set,
                        ' storing its Boolean in gTaskOperationResponse, then RefreshFromQB when
                        ' gRefreshDatabase and gLatestDatetimeFound are both set, storing its
                        ' Boolean in gTaskOperationRefreshWhileUpdating. Example: counts all zero,
                        ' refresh on and a date found runs only the refresh; nonzero counts with
                        ' refresh off runs only the update. The refresh starts after UpdateQB
                        ' returns, and a throw from UpdateQB skips the refresh for that table.
                        Select Case tableName
                            Case "Class" '1
                                If canUpdateTable Then
                                    ' gTaskOperationResponse is the only record of the update
                                    ' outcome; it later selects the Update Success text and
                                    ' whether the update-side history row is written.
                                    gTaskOperationResponse = _class.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = _class.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        ' This warning is logged once for each table handled while
                                        ' refresh is on and no date was found; the update above
                                        ' has still run for that table.
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Vendor Type" '17
                                If canUpdateTable Then
                                    gTaskOperationResponse = vendorType.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = vendorType.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Inventory Site" '18
                                If canUpdateTable Then
                                    gTaskOperationResponse = inventorySite.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = inventorySite.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Billing Rate" '21
                                If canUpdateTable Then
                                    gTaskOperationResponse = billingRate.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = billingRate.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Unit Of Measure Set" '23
                                If canUpdateTable Then
                                    gTaskOperationResponse = unitOfMeasureSet.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = unitOfMeasureSet.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' For this table the DB name currency is looked up and written to
                            ' history and events as currencies, per the mapping above.
                            Case "Currency" '24
                                If canUpdateTable Then
                                    gTaskOperationResponse = currency.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = currency.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Vehicle" '25
                                If canUpdateTable Then
                                    gTaskOperationResponse = vehicle.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = vehicle.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Price Level" '26
                                If canUpdateTable Then
                                    gTaskOperationResponse = priceLevel.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = priceLevel.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "To Do" '34
                                If canUpdateTable Then
                                    gTaskOperationResponse = toDo.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = toDo.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Ship Method" '35
                                If canUpdateTable Then
                                    gTaskOperationResponse = shipMethod.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = shipMethod.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Sales Rep" '36
                                If canUpdateTable Then
                                    gTaskOperationResponse = salesRep.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = salesRep.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Sales Tax Code" '37
                                If canUpdateTable Then
                                    gTaskOperationResponse = salesTaxCode.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = salesTaxCode.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Payment Method" '38
                                If canUpdateTable Then
                                    gTaskOperationResponse = paymentMethod.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = paymentMethod.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Payroll Item Wage" '42
                                If canUpdateTable Then
                                    gTaskOperationResponse = payrollItemWage.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = payrollItemWage.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Other Name" '43
                                If canUpdateTable Then
                                    gTaskOperationResponse = otherName.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = otherName.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Customer Type" '44
                                If canUpdateTable Then
                                    gTaskOperationResponse = customerType.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = customerType.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Customer Message" '46
                                If canUpdateTable Then
                                    gTaskOperationResponse = customerMsg.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = customerMsg.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Job Type" '48
                                If canUpdateTable Then
                                    gTaskOperationResponse = jobType.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = jobType.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Standard Terms and Date Driven Terms both call the same terms
                            ' object; a task listing both names runs terms.UpdateQB and
                            ' terms.RefreshFromQB once for each name, with the per-table globals
                            ' reset between them.
                            Case "Standard Terms" '55
                                If canUpdateTable Then
                                    gTaskOperationResponse = terms.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = terms.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' This second name bound to terms uses the DB and QB names that
                            ' gTableList gives for Date Driven Terms in its history row and report
                            ' line.
                            Case "Date Driven Terms" '56
                                If canUpdateTable Then
                                    gTaskOperationResponse = terms.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = terms.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Employee" '65
                                If canUpdateTable Then
                                    gTaskOperationResponse = employee.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = employee.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Account" '13
                                If canUpdateTable Then
                                    gTaskOperationResponse = account.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = account.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Listing Bill in the task is also what allows the post-loop
                            ' RefreshBill step to run.
                            Case "Bill" '88
                                If canUpdateTable Then
                                    gTaskOperationResponse = bill.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = bill.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Customer in the task is also the condition for the post-loop
                            ' RefreshCustomer step.
                            Case "Customer" '85
                                If canUpdateTable Then
                                    gTaskOperationResponse = customer.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = customer.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Vendor in the task is also the condition for the post-loop
                            ' RefreshVendor step.
                            Case "Vendor" '89
                                If canUpdateTable Then
                                    gTaskOperationResponse = vendor.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = vendor.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Discount" '107
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemDiscount.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemDiscount.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Fixed Asset" '108
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemFixedAsset.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemFixedAsset.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Group" '109
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemGroup.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemGroup.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Item Inventory Assembly and Item Inventory are the two names that
                            ' allow the post-loop RefreshInventory step; either one is enough.
                            Case "Item Inventory Assembly" '111
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemInventoryAssembly.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemInventoryAssembly.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' This name also satisfies the table condition of the post-loop
                            ' RefreshInventory step.
                            Case "Item Inventory" '110
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemInventory.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemInventory.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Non Inventory" '112
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemNonInventory.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemNonInventory.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Other Charge" '113
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemOtherCharge.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemOtherCharge.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Payment" '114
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemPayment.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemPayment.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Sales Tax Group" '116
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemSalesTaxGroup.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemSalesTaxGroup.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Sales Tax" '117
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemSalesTax.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemSalesTax.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Service" '118
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemService.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemService.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Subtotal" '119
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemSubtotal.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemSubtotal.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Item Receipt" '122
                                If canUpdateTable Then
                                    gTaskOperationResponse = itemReceipt.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = itemReceipt.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Invoice" '132
                                If canUpdateTable Then
                                    gTaskOperationResponse = invoice.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = invoice.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Credit Memo" '135
                                If canUpdateTable Then
                                    gTaskOperationResponse = creditMemo.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = creditMemo.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Sales Receipt" '136
                                If canUpdateTable Then
                                    gTaskOperationResponse = salesReceipt.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = salesReceipt.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Sales Order" '137
                                If canUpdateTable Then
                                    gTaskOperationResponse = salesOrder.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = salesOrder.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Purchase Order in the task is the condition for the post-loop
                            ' RefreshPurchaseOrder step.
                            Case "Purchase Order" '138
                                If canUpdateTable Then
                                    gTaskOperationResponse = purchaseOrder.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = purchaseOrder.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Estimate" '149
                                If canUpdateTable Then
                                    gTaskOperationResponse = estimate.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = estimate.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Credit Card Credit" '158
                                If canUpdateTable Then
                                    gTaskOperationResponse = creditCardCredit.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = creditCardCredit.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Credit Card Charge" '159
                                If canUpdateTable Then
                                    gTaskOperationResponse = creditCardCharge.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = creditCardCharge.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' The DB name check is mapped to checks for the date lookup, both
                            ' history rows and the TableCompleted events.
                            Case "Check" '160
                                If canUpdateTable Then
                                    gTaskOperationResponse = check.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = check.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Receive Payment" '176
                                If canUpdateTable Then
                                    gTaskOperationResponse = receivePayment.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = receivePayment.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Sales Tax Payment Check" '185
                                If canUpdateTable Then
                                    gTaskOperationResponse = salesTaxPaymentCheck.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = salesTaxPaymentCheck.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Journal Entry" '190
                                If canUpdateTable Then
                                    gTaskOperationResponse = journalEntry.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = journalEntry.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Transfer Inventory" '200
                                If canUpdateTable Then
                                    gTaskOperationResponse = transferInventory.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = transferInventory.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Time Tracking" '216
                                If canUpdateTable Then
                                    gTaskOperationResponse = timeTracking.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = timeTracking.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Transfer" '219
                                If canUpdateTable Then
                                    gTaskOperationResponse = transfer.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = transfer.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Vehicle Mileage" '246
                                If canUpdateTable Then
                                    gTaskOperationResponse = vehicleMileage.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = vehicleMileage.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Vendor Credit" '255
                                If canUpdateTable Then
                                    gTaskOperationResponse = vendorCredit.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = vendorCredit.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Inventory Adjustment" '1280
                                If canUpdateTable Then
                                    gTaskOperationResponse = inventoryAdjustment.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = inventoryAdjustment.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Deposit" '380
                                If canUpdateTable Then
                                    gTaskOperationResponse = deposit.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = deposit.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Charge" '1271
                                If canUpdateTable Then
                                    gTaskOperationResponse = charge.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = charge.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Build Assembly" '1300
                                If canUpdateTable Then
                                    gTaskOperationResponse = buildAssembly.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = buildAssembly.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Bill Payment Credit Card" '1372
                                If canUpdateTable Then
                                    gTaskOperationResponse = billPaymentCreditCard.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = billPaymentCreditCard.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "Bill Payment Check" '1373
                                If canUpdateTable Then
                                    gTaskOperationResponse = billPaymentCheck.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = billPaymentCheck.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            Case "AR Refund Credit Card" '1374
                                If canUpdateTable Then
                                    gTaskOperationResponse = aRRefundCreditCard.UpdateQB()
                                End If

                                If gRefreshDatabase Then
                                    If gLatestDatetimeFound Then
                                        gTaskOperationRefreshWhileUpdating = aRRefundCreditCard.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                    End If
                                End If
                            ' Workers Comp Code runs only when gSDKDBVer is greater than 5.
                            ' Otherwise neither call is made, both result flags stay False, no
                            ' history row is written, and the table still gets a report line with
                            ' zero counts and a pass through the cancel check.
                            Case "Workers Comp Code" '1605
                                If gSDKDBVer > 5 Then ' was not used in qbsdk 8.0
                                    If canUpdateTable Then
                                        gTaskOperationResponse = workersCompCode.UpdateQB()
                                    End If

                                    If gRefreshDatabase Then
                                        If gLatestDatetimeFound Then
                                            gTaskOperationRefreshWhileUpdating = workersCompCode.RefreshFromQB() 'Populate the DB and update to QB (UpdateQB)
                                        Else
                                            glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Update and Refresh task operation to refresh ." & gCurrentTableNameDB & " . The Update to QuickBooks operation is the only one that will be run at this time.", gMyName, False)
                                        End If
                                    End If
                                End If
                            ' Any name without a case, including ListMerge when other tables are
                            ' listed, ends the iteration here: gTableEndTime is not set, and the
                            ' table gets no history rows, totals, report line or cancel check.
                            Case Else
                                Continue For
                        End Select


                        ' This is reached only when the Select finishes normally; a table that
                        ' throws skips it, but such a table also writes no history.
                        gTableEndTime = Date.Now
                    Catch ex As Exception
                        ' An exception in a table's work ends that table here; it is logged and
                        ' added to the error list. The table gets no history rows, no totals, no report
                        ' line and no cancel check. The loop then goes on with the next table.
                        glog.LogEntry(gError, ex.Message & ". Table: " & tableName & ". Method: ForceUpdateQuickBooks", gMyName, False)
                        NewError(tableName, "Method: ForceUpdateQuickBooks", ex.Message, "")
                        Continue For
                    End Try

                    ' Create update history table if operation=1 and populate or 2 and update to QB
                    Dim historyStatus As String = "" ' Let the user know the task response result
                    ' historyStatus is built in two parts. The update part is Update Success when
                    ' UpdateQB returned True, otherwise .Update Failed if gErrorList has an
                    ' UpdateQB entry for this QB name, otherwise nothing. The refresh part then
                    ' adds .Refresh Success or .Refresh Failed the same way. Example: True and
                    ' True gives Update Success.Refresh Success; False with an UpdateQB error,
                    ' then False with no Refreshing error, gives .Update Failed.
                    If gTaskOperationResponse Then
                        historyStatus = historyStatus & "Update Success"
                    Else
                        ' gErrorList holds errors from the whole task, not only this table, so the
                        ' search is narrowed by QB table name and FunctionFail; Exit For stops at
                        ' the first match so the text is added at most once.
                        For Each er_UpdateFail As ErrorClass In gErrorList
                            If er_UpdateFail.TableName = gCurrentTableNameQB Then
                                If er_UpdateFail.FunctionFail = "UpdateQB" Then 'Not cancel the task.
                                    historyStatus = historyStatus & ".Update Failed"
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' A False flag also covers a refresh that never ran, because refresh was off
                    ' or no date was found; the text then depends only on whether a Refreshing
                    ' error for this table name is already in the list.
                    If gTaskOperationRefreshWhileUpdating Then
                        historyStatus = historyStatus & ".Refresh Success"
                    Else
                        For Each er_RefreshFail As ErrorClass In gErrorList
                            If er_RefreshFail.TableName = gCurrentTableNameQB Then
                                If er_RefreshFail.FunctionFail = "Refreshing" Then
                                    historyStatus = historyStatus & ".Refresh Failed"
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The refresh-side row needs either flag; gTaskOperationPopulateWhileUpdating
                    ' is not assigned anywhere in this method, so it contributes whatever value it
                    ' already holds.
                    If gTaskOperationRefreshWhileUpdating Or gTaskOperationPopulateWhileUpdating Then
                        ' A refresh that changed no rows writes no history row and raises no
                        ' TableCompleted; counts of 0, 0 and 0 skip the block even when the
                        ' refresh returned True.
                        If gRowsAdded <> 0 Or gRowsUpdated <> 0 Or gRowsDeleted <> 0 Then
                            Dim currentTableNameDBHistory As String = gCurrentTableNameDB
                            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then ' the order of the tables be created
                                currentTableNameDBHistory = currentTableNameDBHistory & "s"
                            ElseIf gCurrentTableNameDB = "currency" Then
                                currentTableNameDBHistory = "currencies"
                            End If
                            ' This row carries the gRows counts, the task's own operation
                            ' description, the combined historyStatus and the table timings from
                            ' around the Select.
                            UpdateHistoryTable(currentTableNameDBHistory, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRowsAdded, gRowsUpdated, gRowsDeleted, historyStatus, gTableStartTime.ToString, gTableEndTime.ToString)
                            Dim tableCompletedOperation As String = ""
                            ' gTaskOperationRefreshWhileUpdating can only become True when
                            ' gLatestDatetimeFound is True, so the Populate name here is reached
                            ' only through gTaskOperationPopulateWhileUpdating.
                            If gLatestDatetimeFound Then
                                tableCompletedOperation = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.UpdateQuickBooks)
                            Else
                                tableCompletedOperation = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.Populate)
                            End If
                            ' The event carries the mapped DB name, so listeners see checks,
                            ' transactions or currencies for those tables.
                            RaiseEvent TableCompleted(currentTableNameDBHistory, tableCompletedOperation, gRowsAdded, gRowsUpdated, gRowsDeleted)
                        End If
                    End If

                    ' The update-side history row and the TableCompleted event below use the
                    ' gRecord counts. When both this block and the one above fire, one table gets
                    ' two history rows.
                    If gTaskOperationResponse Then
                        ' An update that changed nothing writes no row; gRecordAdded of 2 with the
                        ' other two at 0 is enough to write one.
                        If gRecordAdded <> 0 Or gRecordUpdated <> 0 Or gRecordDeleted <> 0 Then
                            Dim currentTableNameDBHistory As String = gCurrentTableNameDB
                            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then ' the order of the tables be created
                                currentTableNameDBHistory = currentTableNameDBHistory & "s"
                            ElseIf gCurrentTableNameDB = "currency" Then
                                currentTableNameDBHistory = "currencies"
                            End If
                            ' This row uses the same historyStatus text as the refresh-side row,
                            ' so both rows show the combined update and refresh result.
                            UpdateHistoryTable(currentTableNameDBHistory, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRecordAdded, gRecordUpdated, gRecordDeleted, historyStatus, gTableStartTime.ToString, gTableEndTime.ToString)
                            Dim tableCompletedOperation As String = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation)

                            ' The operation name here is always the task's own, unlike the
                            ' refresh-side event, which picks Update or Populate from
                            ' gLatestDatetimeFound.
                            RaiseEvent TableCompleted(currentTableNameDBHistory, tableCompletedOperation, gRecordAdded, gRecordUpdated, gRecordDeleted)
                        End If
                    End If
                    ' Task totals add up only the gRows counts. The gRecord counts appear only in
                    ' the per-table update history rows and their TableCompleted events.
                    TotalNewRowsAdded += gRowsAdded
                    ' Example: two tables with gRows counts of 3, 0, 1 and 2, 5, 0 give totals of
                    ' 5 added, 5 updated and 1 deleted for the final task history row.
                    TotalRowsUpdated += gRowsUpdated
                    TotalRowsDeleted += gRowsDeleted

                    ' The report line names the table by its QB name and shows the gRows counts,
                    ' so a table that ran only UpdateQB is listed with 0, 0 and 0 even when
                    ' records were sent. gTaskReportList is not cleared in this method and is
                    ' passed to SendEmailNotification on each of the four exits.
                    gTaskReportList.Add("Table name: " & gCurrentTableNameQB & ". RowsAdded: " & gRowsAdded.ToString & ". RowsUpdated: " & gRowsUpdated.ToString & ". RowsDeleted: " & gRowsDeleted.ToString)
                    ' Cancellation is checked only here, after a table's results are recorded, so
                    ' a cancel raised during a table takes effect once that table ends; tables
                    ' skipped by Continue For do not reach this check. Jumping to Cancelled skips
                    ' the post-loop refreshes, the final task history row and TaskCompletedEvent.
                    If gCancel Then GoTo Cancelled
                Next
                ' gTaskEndTime is set after the last table and before the post-loop refreshes, so
                ' their time is not inside the task's recorded span.
                gTaskEndTime = Date.Now
                ' By now gRefreshDatabase reflects only the task operation, so these follow-up
                ' refreshes run only for Update and Refresh tasks. Each is gated by a shared
                ' collection being non-empty and, for all but the last, by the related table name
                ' being in the task. They run in a fixed order: inventory, purchase orders, bills,
                ' vendors, customers, transactions.
                If gRefreshDatabase Then
                    gAppendData = ""
                    ' RefreshInventory needs at least one entry in gTxnLineItemIDKEY and either
                    ' inventory table name in the task.
                    If gTxnLineItemIDKEY.Count > 0 Then
                        If gTask.Tables.Contains("Item Inventory Assembly") Or gTask.Tables.Contains("Item Inventory") Then
                            RefreshInventory()
                        End If
                    End If

                    ' Any one of the three collections being non-empty is enough, as long as
                    ' Purchase Order is in the task.
                    If gTxnBillLinkedIDKEY.Count > 0 Or gPurchaseOrderTxnIDsLinkedToItemReceipts.Count > 0 Or gPurchaseOrderTxnIDsAppliedFromReceivePayment.Count > 0 Then
                        If gTask.Tables.Contains("Purchase Order") Then
                            RefreshPurchaseOrder()
                        End If
                    End If

                    ' RefreshBill needs entries in gTxnBillAppliedToTxnIDKEY and Bill in the task.
                    If gTxnBillAppliedToTxnIDKEY.Count > 0 Then
                        If gTask.Tables.Contains("Bill") Then
                            RefreshBill()
                        End If
                    End If

                    ' RefreshVendor needs entries in gVendorLinkedToBill and Vendor in the task.
                    If gVendorLinkedToBill.Count > 0 Then
                        If gTask.Tables.Contains("Vendor") Then
                            RefreshVendor()
                        End If
                    End If

                    ' RefreshCustomer needs entries in gCustomerLinkedToInvoice and Customer in
                    ' the task.
                    If gCustomerLinkedToInvoice.Count > 0 Then
                        If gTask.Tables.Contains("Customer") Then
                            RefreshCustomer()
                        End If
                    End If
                    ' Unlike the steps above, RefreshTransactions is not gated on any table name;
                    ' either collection being non-empty is enough.
                    If gReceivePaymentListLinkedToInvoice.Count > 0 Or gInvoiceListLinkedToSalesOrder.Count > 0 Then
                        RefreshTransactions()
                    End If
                End If
            End If
            'Update ListMerge
            If gTask.Tables.Contains("ListMerge") And gTask.Tables.Count = 1 Then
                ' The merge has its own start and end times and stores its Boolean result in
                ' gTaskOperationResponse, which decides both the status text and whether a history
                ' row is written.
                gTableStartTime = Date.Now
                gTaskOperationResponse = listMerger.MergeToQB()

                gTableEndTime = Date.Now
                Dim historyStatus As String = "" ' Let the user know the task response result
                If gTaskOperationResponse Then
                    historyStatus = historyStatus & "Update Success"
                Else
                    historyStatus = historyStatus & "Update Failed"
                End If

                If gTaskOperationResponse Then
                    ' The ListMerge row is written only on success, as a Merge operation with
                    ' gRecordAdded as the added count; a failed merge writes no row.
                    UpdateHistoryTable("ListMerge", "Merge", gRecordAdded, 0, 0,
                                       historyStatus, gTableStartTime.ToString, gTableEndTime.ToString)
                End If

            End If

            '*** UPDATE ALL TABLES ***************************************************************************************
            gIDKEYUpdating = ""

            ' The task status depends only on whether gErrorList has any entry; one failed table
            ' among ten still gives Completed with errors.
            Dim taskStatus As String = ""
            If gErrorList.Count > 0 Then
                StatusUpdate("Completed with errors. Check the error table, please!")
                taskStatus = "Completed with errors. Check the error table"
            Else
                StatusUpdate("Completed")
                taskStatus = "Completed"
            End If

            '*************************
            'UPDATE HISTORY TABLE
            'gTask has the information of the task runned

            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), TotalNewRowsAdded, TotalRowsUpdated, TotalRowsDeleted,
                                          taskStatus, gTaskStartTime.ToString, gTaskEndTime.ToString, gTaskEndTime.ToString)
            ' The completed exit passes True, False and an empty message, while the cancelled and
            ' error exits pass False, True and a message.
            SendEmailNotification(True, False, "", gTaskReportList)

            ' On each exit the error list is sent before CloseDatabaseConnection runs, and
            ' QuickBooks is closed before the database.
            SendErrorListToDatabase()
            CloseQBConnection()
            CloseDatabaseConnection()

            ' The completion message is built after both connections are closed, and
            ' TaskCompletedEvent is the last step of this path.
            Dim completedEventMessage = ""
            If gErrorList.Count > 0 Then
                completedEventMessage = "Completed with errors at: " & Date.Now.ToString & ". Check the error_table/SDKCore.txt, please!"
            Else
                completedEventMessage = "Completed at: " & Date.Now.ToString
            End If
            RaiseEvent TaskCompletedEvent(completedEventMessage)

            ' Exit Sub keeps the completed path from running into the Cancelled and
            ' CompletedWithErrors blocks below.
            Exit Sub

' This label is reached only from the cancel check inside the loop.
Cancelled:
            ' Errors are sent first, then the status, e-mail and log. gCancel is reset next so the
            ' next task does not start already cancelled, and only then are the connections
            ' closed.
            SendErrorListToDatabase()
            gIDKEYUpdating = ""
            StatusUpdate("Cancelled")
            SendEmailNotification(False, True, "Cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gTaskReportList)
            glog.LogEntry(gInfo, "Task: " & _taskName & " cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gMyName, False)
            gCancel = False
            CloseQBConnection()
            CloseDatabaseConnection()
            ' TaskCancelledEvent receives only the current time as text.
            RaiseEvent TaskCancelledEvent(Date.Now.ToString)


            Exit Sub 'Cancelled

' This label is reached from the two connect failures and from a failed OpenDatabaseConnection,
' each before any table runs.
CompletedWithErrors:
            SendErrorListToDatabase()
            gIDKEYUpdating = ""
            StatusUpdate("Error")
            ' The logged and e-mailed text uses gStatusMessage as set by whichever step jumped
            ' here.
            glog.LogEntry(gError, gStatusMessage & ". Method: UpdateQuickBooks", gMyName, False)
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & gStatusMessage, gTaskReportList)
            CloseQBConnection()
            CloseDatabaseConnection()

            ' TaskErrorEvent is the last step of this path, raised after both connections are
            ' closed.
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & gStatusMessage)
            Exit Sub

        Catch ex As Exception
            ' This catches exceptions thrown outside the per-table Try, such as in connecting,
            ' loading settings, the history and report code after each table, the post-loop
            ' refreshes or the ListMerge block. The exception is not added to gErrorList; its
            ' message goes only to the e-mail, the log and TaskErrorEvent, and no final task
            ' history row is written.
            SendErrorListToDatabase()
            gIDKEYUpdating = ""
            StatusUpdate("Error")
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & ex.Message, gTaskReportList)
            glog.LogEntry(gError, ex.Message & ". Method: UpdateQuickBooks", gMyName, False)
            CloseQBConnection()
            CloseDatabaseConnection()

            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & ex.Message)

        End Try

    End Sub

#End Region

End Class
