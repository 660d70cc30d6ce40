' Runs a refresh task that brings database tables up to date from QuickBooks: it connects to
' QuickBooks (directly, or on a worker thread alongside a waiting thread), opens the database,
' loads company settings and then walks the task's table list in order. For each table it looks up
' the latest modification date already stored. It then calls that table's handler: RefreshFromQB
' when a date exists, or Populate for four tables that are reloaded whatever the date. The outcome
' goes into history rows, the report list and TablesNotRun. Handlers and this method communicate
' through shared globals such as gRowsAdded, gTaskOperationResponse and gLatestDatetime, which are
' reset around each table. After the loop, dependent inventory, purchase order and transaction
' refreshes run, then totals, email, error upload and connection closing; cancellation and
' connection failure leave through the CancelTask and EndOFRun labels.
Imports Enumerations
Imports System.Data.Odbc
Imports System.Threading

Partial Public Class QBInterface
#Region "Private Methods"

#Region "Task"

    ''' <summary>
    ''' _taskName labels events, logs and emails, and _AccessCode is handed to the QuickBooks
    ''' connection. The method ends in one of four ways: normal completion (Exit Sub after
    ''' TaskCompletedEvent), cancellation (CancelTask, TaskCancelledEvent), a connection failure
    ''' (EndOFRun, TaskErrorEvent), or an exception outside a table (outer Catch, TaskErrorEvent).
    ''' Each of these closes both connections before raising its final event.
    ''' </summary>
    Private Sub RefreshDatabaseFromQB(_taskName As String, _AccessCode As String)
        ' Declared as Object, so the later Thread assignment and the Start call are bound at run
        ' time; when gKillQuickBooksTask is False the variable stays a plain Object and is not
        ' used.
        Dim killQBTaskThread As New Object

        ' The kill thread is started and not joined anywhere in this method, so
        ' KillQuickBooksTaskFunction runs alongside the whole task, including the connection
        ' attempt below.
        If gKillQuickBooksTask = True Then
            killQBTaskThread = New Thread(AddressOf KillQuickBooksTaskFunction)
            killQBTaskThread.Start()
        End If

        Try
            ' TaskStartEvent fires before any connection attempt, so listeners see a start even
            ' for runs that end at EndOFRun.
            RaiseEvent TaskStartEvent(_taskName)
            glog.LogEntry(gInfo, "Starting task: " & _taskName & ". Refreshing database from QuickBooks.", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            RaiseEvent StatusEvent_StatusEvent("Starting task: " & _taskName & ".", gCancel)
            ' Cleared at the start of the run so a value left in gAppendData by an earlier run is
            ' not reused.
            gAppendData = ""

            'Open connection to QB
            RaiseEvent StatusEvent_StatusEvent("Connecting to QuickBooks.", gCancel)

            ' Stored before either connection path runs; ConnectToQuickBooks is started as a
            ' thread entry point with no arguments, so anything it needs has to come from shared
            ' members rather than parameters.
            AccessCodeRet = _AccessCode

            Dim connectToQuickBooksThread As Thread
            ' In this path both the waiting thread and the connect thread are joined. The outcome
            ' is read from gConnected once the connect attempt has finished.
            If gSetWaitingToConnectToQuickBooksThread = True Then
                ' The connect attempt starts first so the waiting thread, started next, overlaps
                ' with it rather than running ahead of it.
                connectToQuickBooksThread = New Thread(AddressOf ConnectToQuickBooks)
                connectToQuickBooksThread.Start()

                WaitingToConnectToQuickBooksThread = New Thread(AddressOf WaitingToConnectToQuickBooks)
                WaitingToConnectToQuickBooksThread.Start()
                WaitingToConnectToQuickBooksThread.Join()
                connectToQuickBooksThread.Join()

                If gConnected = False Then
                    ' This path replaces gConnectionErrorMessage with a fixed text and, unlike the
                    ' direct path below, makes no NewError call for the failure.
                    gConnectionErrorMessage = "Error connecting to QuickBooks."
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)

                    gStatusMessage = gConnectionErrorMessage

                    ' Jumps past all database work to EndOFRun; the gStatusMessage set just above
                    ' is the text that label logs, emails and raises with TaskErrorEvent.
                    GoTo EndOFRun
                End If

            Else
                ' Direct path: ConnectToQB gets the access code and the task's company file path
                ' and returns False on failure; the message logged and reported is whatever
                ' gConnectionErrorMessage holds after that call.
                If Not ConnectToQB(_AccessCode, gTask.CompanyFilePath) Then
                    glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName, False)

                    gStatusMessage = gConnectionErrorMessage
                    ' Recorded under the task name rather than a table name, since no table has
                    ' been reached yet.
                    NewError(_taskName, "Method: RefreshDatabaseFromQB", gStatusMessage, "")
                    GoTo EndOFRun

                End If
            End If

            ' Reached only when one of the two connection paths succeeded, because both failure
            ' branches jump to EndOFRun.
            glog.LogEntry(gInfo, "Connected To QuickBooks.", gMyName, False)

            RaiseEvent StatusEvent_StatusEvent("Connected To QuickBooks.", gCancel)
            gSupportSubTablesPopulate = gTask.SupportSubTablesPopulate
            'Open connection to Database server
            If OpenDatabaseConnection() = False Then
            Else

                ' Company preferences, QuickBooks settings and data extension definitions are
                ' loaded once, after both connections are open and before the first table, so
                ' every handler in the loop runs after them; the Price Level case reads
                ' Preferences.IsUsingPriceLevels.
                GetCompanyPreferences()
                GetQuickBooksSetting()
                GetDataExtDefFromQB()

                ' Task-wide totals accumulated after each table: searchAndReplace sums gRowsAdded,
                ' updates sums gRowsUpdated and inserts sums gRowsDeleted, and they are passed to
                ' the final history row in that order. Example: tables with added/updated/deleted
                ' of 2/0/1 and 3/4/0 give 5, 4 and 1.
                Dim searchAndReplace = 0
                Dim updates = 0
                Dim inserts = 0

                gTaskStartTime = DateTime.Now
                ' A task-level history row is written before the first table with zero counts, an
                ' empty status and gTaskStartTime in both time slots; the matching call after the
                ' loop writes the totals, the status and gTaskEndTime.
                UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, "", gTaskStartTime.ToString, "", gTaskStartTime.ToString)

                ' Tables are processed one at a time in the order of gTask.Tables; the handlers
                ' share the globals reset below, so one table's handler must finish before the
                ' next starts.
                For Each table As String In gTask.Tables
                    ' The inner Try covers per-table setup and the handler call; an exception here
                    ' is confined to the current table and the loop moves on to the next one.
                    Try
                        ' These globals are shared by every table handler, so they are cleared
                        ' before each table; so is the result, which a table that takes no branch
                        ' would otherwise keep from the previous table.
                        gTaskOperationResponse = False
                        gRowsAdded = 0
                        gRowsUpdated = 0
                        gRowsDeleted = 0
                        gTraceFileCount = 0
                        gResponse = ""
                        gResponseQBError = ""

                        ' Both names come from the same lookup by the task's table name: the
                        ' database name drives the date lookup, history and events, while the
                        ' QuickBooks name is used for error matching and the report line.
                        gCurrentTableNameDB = gTableList.GetTableByName(table).TableNameDB
                        gCurrentTableNameQB = gTableList.GetTableByName(table).TableNameQB
                        RaiseEvent TableEvent(table)

                        ' The database name is pluralised for three tables: "check" becomes
                        ' "checks", "transaction" becomes "transactions" and "currency" becomes
                        ' "currencies"; every other name passes through unchanged. The same
                        ' mapping is repeated in both result branches below, so a new exception
                        ' has to be added in all three places.
                        Dim currentTableNameDBReplaceCheckAndTransaction As String = gCurrentTableNameDB
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                            currentTableNameDBReplaceCheckAndTransaction = currentTableNameDBReplaceCheckAndTransaction & "s"
                        ElseIf gCurrentTableNameDB = "currency" Then
                            currentTableNameDBReplaceCheckAndTransaction = "currencies"
                        End If

                        ' Set before the date lookup and the reconnect check, so the table's
                        ' recorded duration includes both.
                        gTableStartTime = DateTime.Now

                        ' Fills gLatestDatetime for this table under the mapped name; the
                        ' Date.MinValue test below reads it.
                        GetLatestDateModifiedTable(currentTableNameDBReplaceCheckAndTransaction)

                        ' The connection is checked only after the date lookup has already used
                        ' it. If the reconnect fails, Continue For skips the table without adding
                        ' it to TablesNotRun, without a history row or report line, without the
                        ' cancel check and without resetting gLatestDatetime.
                        If gConnectionOpen = False Then
                            glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open.", gMyName, False)

                            glog.LogEntry(gInfo, "IxlaTraDesktop will try to reconnect to the database: " & gDatabaseSchema.DbName, gMyName, False)

                            If OpenDatabaseConnection() = False Then
                                glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open. Table: " & currentTableNameDBReplaceCheckAndTransaction & " didn't run because IxlaTra Desktop cannot connect to the database", gMyName, False)
                                Continue For
                            End If

                        End If

                        ' A default (Nothing) DateTime means no modification date was found, so the
                        ' table counts as never populated.
                        If gLatestDatetime = Date.MinValue Then
                            glog.LogEntry(gInfo, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. So, IxlaTraDesktop will run a full populate operation on the table.", gMyName, False)
                            ' With gLatestDatetimeFound False, the RefreshFromQB cases below only
                            ' log a warning; only the four Populate cases still call a handler.
                            gLatestDatetimeFound = False
                        Else
                            ' DateMacro is set to All only when a date was found, and nothing in
                            ' this method resets it, so once one table sets it, later tables in
                            ' the same run keep All.
                            gTask.DateMacro = qbDateMacro.All
                            gLatestDatetimeFound = True
                        End If

                        ' Reapplied from gLSConfig before each handler call, so every table starts
                        ' from the configured records-per-query value whatever the previous table
                        ' left on gTask.
                        gTask.AmountRecordsPerQuery = gLSConfig.QuantityOfRecordsToRqPerQuery
                        CheckIfTableHasRecords()

                        ' Matching is on the task's table names exactly as written in the Case
                        ' labels. A name with no Case leaves gTaskOperationResponse False, so the
                        ' table is reported as failed and added to TablesNotRun without any
                        ' handler having run.
                        Select Case table
                            Case "Company"
                                ' Company is one of four tables (with Receive Payment to Deposit,
                                ' Template and Item Sites) that run Populate whether or not a
                                ' modification date was found; the result is kept in
                                ' gTaskOperationPopulateWhileRefreshing as well as in
                                ' gTaskOperationResponse.
                                gTaskOperationPopulateWhileRefreshing = company.Populate
                                gTaskOperationResponse = gTaskOperationPopulateWhileRefreshing
                            Case "Class"
                                ' Pattern for the RefreshFromQB cases: the handler runs only when
                                ' a modification date exists. Otherwise only a warning is logged,
                                ' gTaskOperationResponse keeps the False set at the top of the
                                ' loop, and the table goes through the failure branch below,
                                ' getting ".Refresh Failed" in history and an entry in
                                ' TablesNotRun.
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = _class.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Receive Payment to Deposit"
                                gTaskOperationPopulateWhileRefreshing = receivePaymenttoDeposit.Populate
                                gTaskOperationResponse = gTaskOperationPopulateWhileRefreshing

                            Case "Vendor Type"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = vendorType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Inventory Site"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = inventorySite.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Billing Rate"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = billingRate.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Unit Of Measure Set"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = unitOfMeasureSet.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Currency"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = currency.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Vehicle"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = vehicle.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Price Level"
                                ' Price Level is skipped entirely when
                                ' Preferences.IsUsingPriceLevels is not True: no handler and no
                                ' warning, so gTaskOperationResponse stays False and the table is
                                ' recorded as failed and not run.
                                If Preferences.IsUsingPriceLevels = True Then
                                    If gLatestDatetimeFound = True Then
                                        gTaskOperationResponse = priceLevel.RefreshFromQB
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                    End If

                                End If

                            Case "To Do"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = toDo.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Ship Method"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = shipMethod.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Sales Rep"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = salesRep.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Sales Tax Code"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = salesTaxCode.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Payment Method"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = paymentMethod.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Payroll Item Wage"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = payrollItemWage.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Payroll Item Non Wage"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = payrollItemNonWage.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Other Name"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = otherName.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Customer Type"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = customerType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Customer Message"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = customerMsg.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Job Type"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = jobType.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Terms"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = terms.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Employee"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = employee.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Account"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = account.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Template"
                                gTaskOperationPopulateWhileRefreshing = template.Populate
                                gTaskOperationResponse = gTaskOperationPopulateWhileRefreshing

                            Case "Bill"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = bill.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Customer"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = customer.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Vendor"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = vendor.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Discount"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemDiscount.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Fixed Asset"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemFixedAsset.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Group"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemGroup.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            ' Item Inventory Assembly and Item Inventory are the two table names
                            ' that let RefreshInventory run after the loop.
                            Case "Item Inventory Assembly"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemInventoryAssembly.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Inventory"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Non Inventory"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemNonInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Other Charge"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemOtherCharge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Payment"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemPayment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Sales Tax Group"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemSalesTaxGroup.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Sales Tax"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemSalesTax.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Service"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemService.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Sites"
                                ' Item Sites has no date check, so its Populate runs even when the
                                ' lookup found no earlier modification date for the table.
                                gTaskOperationPopulateWhileRefreshing = itemSites.Populate
                                gTaskOperationResponse = gTaskOperationPopulateWhileRefreshing

                            Case "Item Subtotal"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemSubtotal.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Item Receipt"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = itemReceipt.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Invoice"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = invoice.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Credit Memo"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = creditMemo.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Sales Receipt"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = salesReceipt.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Sales Order"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = salesOrder.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            ' Purchase Order must be in the task's table list for
                            ' RefreshPurchaseOrder to run after the loop, even when linked IDs
                            ' were collected by other tables.
                            Case "Purchase Order"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = purchaseOrder.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Estimate"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = estimate.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Credit Card Credit"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = creditCardCredit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Credit Card Charge"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = creditCardCharge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            ' When this table's database name is "check", the date lookup, history
                            ' rows and TableCompleted use "checks" through the name mapping above.
                            Case "Check"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = check.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Receive Payment"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = receivePayment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Sales Tax Payment Check"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = salesTaxPaymentCheck.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Journal Entry"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = journalEntry.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Transfer Inventory"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = transferInventory.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Time Tracking"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = timeTracking.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Transaction"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = transaction.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Transfer"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = transfer.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Vehicle Mileage"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = vehicleMileage.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Vendor Credit"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = vendorCredit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Inventory Adjustment"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = inventoryAdjustment.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Deposit"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = deposit.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Charge"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = charge.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Build Assembly"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = buildAssembly.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Bill Payment Credit Card"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = billPaymentCreditCard.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Bill Payment Check"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = billPaymentCheck.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "AR Refund Credit Card"
                                If gLatestDatetimeFound = True Then
                                    gTaskOperationResponse = aRRefundCreditCard.RefreshFromQB
                                Else
                                    glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                End If

                            Case "Workers Comp Code"
                                ' Workers Comp Code needs gSDKDBVer greater than 5; at 5 or below
                                ' nothing runs and no warning is logged, so the table is recorded
                                ' as failed and not run. Example: gSDKDBVer = 5 skips it, while 6
                                ' goes on to the date check.
                                If gSDKDBVer > 5 Then
                                    If gLatestDatetimeFound = True Then
                                        gTaskOperationResponse = workersCompCode.RefreshFromQB
                                    Else
                                        glog.LogEntry(gWarning, "IxlaTraDesktop didn't find record that the table " & gCurrentTableNameDB & " was populated. You will need to run a Populate from QuickBooks task before being able to use the Refresh from QuickBooks task operation.", gMyName, False)

                                    End If
                                End If

                        End Select
                    Catch ex As Exception
                        ' Per-table exception path: the error is logged and recorded under the
                        ' table name, the table joins TablesNotRun and gLatestDatetime is cleared
                        ' before Continue For. As a result it skips the Result text, the history
                        ' row, TableCompleted, the running totals, the report line and the cancel
                        ' check for this table.
                        glog.LogEntry(gError, ex.Message & ". Table: " & table & ". Method: RefreshDatabaseFromQB", gMyName, False)
                        NewError(table, "Method: RefreshDatabaseFromQB", ex.Message, "")
                        gTask.TablesNotRun.Add(table)
                        gLatestDatetime = Nothing

                        Continue For
                    End Try

                    ' Taken after the handler returns and before any history write, so the
                    ' per-table duration covers the lookup and the handler.
                    gTableEndTime = DateTime.Now
                    Dim Result As String = ""
                    ' On success, Result is ".Refresh Success". On failure, the first "Refreshing"
                    ' error whose table name matches the QuickBooks table name adds ".Refresh
                    ' Failed", and ".Refresh Failed" is also set when no such error is found.
                    If gTaskOperationResponse = True Then
                        ' Result starts empty, so a successful table gets exactly ".Refresh
                        ' Success".
                        Result = Result & ".Refresh Success"
                    Else
                        For Each ErrorCls As ErrorClass In gErrorList
                            If ErrorCls.TableName = gCurrentTableNameQB Then
                                If ErrorCls.FunctionFail = "Refreshing" Then
                                    Result = Result & ".Refresh Failed"

                                    Exit For
                                End If
                            End If
                        Next
                        If Result = "" Then
                            Result = ".Refresh Failed"
                        End If
                    End If

                    If gTaskOperationResponse = True Then
                        ' A successful table with no added, updated or deleted rows gets no
                        ' per-table history row and raises no TableCompleted; only its report line
                        ' and the totals record it. Example: counts 0/3/0 write history, while
                        ' 0/0/0 do not.
                        If gRowsAdded <> 0 Or gRowsUpdated <> 0 Or gRowsDeleted <> 0 Then

                            Dim currentTableNameDBReplaceCheckAndTransaction As String = gCurrentTableNameDB
                            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                                currentTableNameDBReplaceCheckAndTransaction = currentTableNameDBReplaceCheckAndTransaction & "s"
                            ElseIf gCurrentTableNameDB = "currency" Then
                                currentTableNameDBReplaceCheckAndTransaction = "currencies"
                            End If

                            ' The operation text in history comes from the task's own operation
                            ' code, while the event below reports Refresh or Populate depending on
                            ' whether a date was found.
                            UpdateHistoryTable(currentTableNameDBReplaceCheckAndTransaction, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRowsAdded, gRowsUpdated, gRowsDeleted, Result, gTableStartTime.ToString, gTableEndTime.ToString)

                            Dim operation As String = ""
                            ' Example: a Company table with no earlier date runs Populate and
                            ' raises TableCompleted with the Populate description; a Bill
                            ' refreshed from a found date raises it with the Refresh description.
                            If gLatestDatetimeFound = True Then
                                operation = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.Refresh)
                            Else
                                operation = gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.Populate)
                            End If

                            RaiseEvent TableCompleted(currentTableNameDBReplaceCheckAndTransaction, operation, gRowsAdded, gRowsUpdated, gRowsDeleted)
                        End If
                    End If

                    ' Failure branch: zero counts and the Result text go to history unless
                    ' gDontUpdateHistoryTable is set, in which case the same zeros are only
                    ' logged. Either way the table is added to TablesNotRun.
                    If gTaskOperationResponse = False Then
                        Dim currentTableNameDBReplaceCheckAndTransaction As String = gCurrentTableNameDB
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                            currentTableNameDBReplaceCheckAndTransaction = currentTableNameDBReplaceCheckAndTransaction & "s"
                        ElseIf gCurrentTableNameDB = "currency" Then
                            currentTableNameDBReplaceCheckAndTransaction = "currencies"
                        End If
                        If gDontUpdateHistoryTable Then
                            glog.LogEntry(gInfo, "Table name: " & currentTableNameDBReplaceCheckAndTransaction & ". RowsAdded: 0. RowsUpdated: 0. RowsDeleted: 0", gMyName, False)
                        Else
                            UpdateHistoryTable(currentTableNameDBReplaceCheckAndTransaction, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, Result, gTableStartTime.ToString, gTableEndTime.ToString)

                        End If

                        gTask.TablesNotRun.Add(table)

                    End If

                    ' Added after both result branches, so counts that a failing handler left in
                    ' the globals still reach the totals; tables that threw or could not reconnect
                    ' never reach this point.
                    searchAndReplace = searchAndReplace + gRowsAdded
                    updates = updates + gRowsUpdated
                    inserts = inserts + gRowsDeleted

                    ' The report line uses the QuickBooks table name; gTaskReportList is passed to
                    ' each SendEmailNotification call in this method.
                    gTaskReportList.Add("Table name: " & gCurrentTableNameQB.ToString & ". RowsAdded: " & gRowsAdded.ToString & ". RowsUpdated: " & gRowsUpdated.ToString & ". RowsDeleted: " & gRowsDeleted.ToString)

                    'Check is cancel button has been pressed
                    If gCancel = True Then
                        GoTo CancelTask
                    End If

                    ' Cleared so the next table's Date.MinValue test does not see this table's
                    ' date if the lookup leaves gLatestDatetime unset; Nothing for a Date equals
                    ' Date.MinValue.
                    gLatestDatetime = Nothing
                Next

                ' Taken before the dependent refreshes, so the task's recorded end time does not
                ' include them.
                gTaskEndTime = DateTime.Now
                ' RefreshInventory needs collected line item IDs and at least one of the two
                ' inventory item tables in this task; the check uses the task's table names, not
                ' database names.
                If gTxnLineItemIDKEY.Count > 0 Then
                    If gTask.Tables.Contains("Item Inventory Assembly") = True Or gTask.Tables.Contains("Item Inventory") = True Then
                        RefreshInventory()
                    End If
                End If

                ' Any one of the three collections having entries is enough, but only when
                ' Purchase Order is among the task's tables.
                If gTxnBillLinkedIDKEY.Count > 0 Or gPurchaseOrderTxnIDsLinkedToItemReceipts.Count > 0 Or gPurchaseOrderTxnIDsAppliedFromReceivePayment.Count > 0 Then
                    If gTask.Tables.Contains("Purchase Order") = True Then
                        RefreshPurchaseOrder()
                    End If
                End If

                ' RefreshTransactions has no table-list condition; it runs whenever either linked
                ' list has entries.
                If gReceivePaymentListLinkedToInvoice.Count > 0 Or gInvoiceListLinkedToSalesOrder.Count > 0 Then
                    RefreshTransactions()
                End If

                Dim status As String = ""
                ' Status depends on gErrorList as a whole, so errors recorded before the loop or
                ' by the dependent refreshes also mark the run as completed with errors.
                If gErrorList.Count > 0 Then
                    StatusUpdate("Completed with errors. Check the error table, please!")
                    status = "Completed with errors. Check the error table"
                Else
                    StatusUpdate("Completed")
                    status = "Completed"
                End If

                ' Task-level history row with the three totals and the status; gTaskEndTime fills
                ' both the end slot and the last time slot, mirroring the start row written before
                ' the loop.
                UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), searchAndReplace, updates, inserts, status, gTaskStartTime.ToString, gTaskEndTime.ToString, gTaskEndTime.ToString)
                ' The notification goes out before the error list is sent to the database and
                ' before either connection closes.
                SendEmailNotification(True, False, "", gTaskReportList)
                ' Runs while the database connection opened earlier is still open; it is closed
                ' two lines later.
                SendErrorListToDatabase()
                CloseQBConnection()
                CloseDatabaseConnection()

                Dim taskCompletedStatus As String = ""
                If gErrorList.Count > 0 Then
                    ' Built after both connections close, so the time in this message is later
                    ' than the gTaskEndTime stored in history.
                    taskCompletedStatus = "Completed with errors at: " & System.DateTime.Now.ToString & ". Check the error_table/SDKCore.txt, please!"
                Else
                    taskCompletedStatus = "Completed at: " & System.DateTime.Now.ToString
                End If

                RaiseEvent TaskCompletedEvent(taskCompletedStatus)
                ' Exit Sub keeps the completed path from running the CancelTask and EndOFRun code
                ' that follows.
                Exit Sub

' Reached only through the GoTo in the table loop. Unlike completion, no task-level history row is
' written here, so the row from the start of the run keeps its zero counts and empty status.
CancelTask:
                SendErrorListToDatabase()
                StatusUpdate("Cancelled")

                glog.LogEntry(gInfo, "Task: " & _taskName & " cancelled by user: " & Environment.UserName & " at: " & System.DateTime.Now.ToString, gMyName, False)
                SendEmailNotification(False, True, "Cancelled by user: " & Environment.UserName & " at: " & System.DateTime.Now.ToString, gTaskReportList)
                ' gCancel is reset before returning; if left True, the next run would stop after
                ' its first table at the cancel check in the loop.
                gCancel = False
                CloseQBConnection()
                CloseDatabaseConnection()
                RaiseEvent TaskCancelledEvent(System.DateTime.Now.ToString)
                ' Exit Sub keeps cancellation from falling through into EndOFRun.
                Exit Sub
            End If

' Reached by the two connection-failure GoTos or by falling out of the If when
' OpenDatabaseConnection returns False; in that last case gStatusMessage is whatever it held
' beforehand.
EndOFRun:
            SendErrorListToDatabase()
            StatusUpdate("Error")
            glog.LogEntry(gError, gStatusMessage & ". Method: RefreshDatabaseFromQB", gMyName, False)

            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & gStatusMessage, gTaskReportList)

            ' Both connections are closed here whether or not this run managed to open them.
            CloseQBConnection()
            CloseDatabaseConnection()
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & gStatusMessage)

        Catch ex As Exception
            ' Outer handler for exceptions outside a table's inner Try, such as connection setup,
            ' settings loads, the dependent refreshes and final reporting. It repeats EndOFRun's
            ' steps with the exception message in place of gStatusMessage.
            SendErrorListToDatabase()
            StatusUpdate("Error")
            glog.LogEntry(gError, ex.Message & ". Method: RefreshDatabaseFromQB", gMyName, False)

            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & ex.Message, gTaskReportList)
            CloseQBConnection()
            CloseDatabaseConnection()
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ". " & ex.Message)
        End Try
    End Sub

#End Region
#End Region

End Class
