' Moves data between QuickBooks and a database by running one named task, and relays progress from
' the per-table objects to the class's own events. RunTask checks the access code, resets the
' shared global state, loads the config, finds the task and its database, and copies config
' switches into globals. It then reorders the tables, updates the schema through ValidateDatabase
' and dispatches on the task's operation. A missing task or database and any exception both end in
' the same cleanup of error list, connections and status before TaskErrorEvent is raised. The
' handlers at the top merge record, child-record, child-table, status and cancel events from every
' table object into single class-level events, so a caller subscribes once instead of to each
' table.
Imports System.Threading
Imports System.IO
Imports IxlaTra
Imports Enumerations
Imports LSSchedulerServerController.SchedulerServerController
Imports SDKDB10
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Math

Partial Public Class QBInterface

    ''' <summary>
    ''' Funnels the sent and total record counts from each table object into one
    ''' RecordEvent_RecordEvent, passing both counts through unchanged. gReports is wired to the
    ''' status and cancel relays below but not to this one, so it raises no record counts here.
    ''' </summary>
    Public Sub RecordEventFromTable(ByVal _CountSent As Integer, ByVal _CountTotal As Integer) Handles company.RecordEvent, _class.RecordEvent, _
        receivePaymenttoDeposit.RecordEvent, vendorType.RecordEvent, inventorySite.RecordEvent, billingRate.RecordEvent, _
        unitOfMeasureSet.RecordEvent, currency.RecordEvent, dataExtDef.RecordEvent, vehicle.RecordEvent, priceLevel.RecordEvent, _
        toDo.RecordEvent, shipMethod.RecordEvent, salesRep.RecordEvent, salesTaxCode.RecordEvent, paymentMethod.RecordEvent, _
        payrollItemWage.RecordEvent, payrollItemNonWage.RecordEvent, otherName.RecordEvent, customerType.RecordEvent, _
        customerMsg.RecordEvent, jobType.RecordEvent, terms.RecordEvent, employee.RecordEvent, account.RecordEvent, _
        template.RecordEvent, bill.RecordEvent, customer.RecordEvent, vendor.RecordEvent, itemDiscount.RecordEvent, _
        itemFixedAsset.RecordEvent, itemGroup.RecordEvent, itemInventoryAssembly.RecordEvent, itemInventory.RecordEvent, _
        itemNonInventory.RecordEvent, itemOtherCharge.RecordEvent, itemPayment.RecordEvent, itemSalesTaxGroup.RecordEvent, _
        itemSalesTax.RecordEvent, itemService.RecordEvent, itemSites.RecordEvent, itemSubtotal.RecordEvent, _
        itemReceipt.RecordEvent, invoice.RecordEvent, creditMemo.RecordEvent, salesReceipt.RecordEvent, salesOrder.RecordEvent, _
        purchaseOrder.RecordEvent, estimate.RecordEvent, creditCardCredit.RecordEvent, creditCardCharge.RecordEvent, _
        check.RecordEvent, receivePayment.RecordEvent, salesTaxPaymentCheck.RecordEvent, journalEntry.RecordEvent, _
        transferInventory.RecordEvent, timeTracking.RecordEvent, transaction.RecordEvent, transfer.RecordEvent, _
        vehicleMileage.RecordEvent, vendorCredit.RecordEvent, inventoryAdjustment.RecordEvent, deposit.RecordEvent, _
        charge.RecordEvent, buildAssembly.RecordEvent, billPaymentCreditCard.RecordEvent, billPaymentCheck.RecordEvent, _
        aRRefundCreditCard.RecordEvent, listMerger.RecordEvent, workersCompCode.RecordEvent, gReportToRun.RecordEvent

        RaiseEvent RecordEvent_RecordEvent(_CountSent, _CountTotal)


    End Sub
    ''' <summary>
    ''' Relays counts for child rows. Only the table objects listed here are wired to it, a subset
    ''' of those feeding RecordEventFromTable, and both counts are forwarded as received.
    ''' </summary>
    Public Sub ChildRecordEventFromTable(ByVal _CountSent As Integer, ByVal _CountTotal As Integer) Handles billingRate.ChildRecordEvent, _
        unitOfMeasureSet.ChildRecordEvent, priceLevel.ChildRecordEvent, employee.ChildRecordEvent, bill.ChildRecordEvent, _
        customer.ChildRecordEvent, vendor.ChildRecordEvent, itemGroup.ChildRecordEvent, itemInventoryAssembly.ChildRecordEvent, _
        itemNonInventory.ChildRecordEvent, itemOtherCharge.ChildRecordEvent, itemSalesTaxGroup.ChildRecordEvent, _
        itemService.ChildRecordEvent, itemReceipt.ChildRecordEvent, invoice.ChildRecordEvent, creditMemo.ChildRecordEvent, _
        salesReceipt.ChildRecordEvent, salesOrder.ChildRecordEvent, purchaseOrder.ChildRecordEvent, estimate.ChildRecordEvent, _
        creditCardCredit.ChildRecordEvent, creditCardCharge.ChildRecordEvent, check.ChildRecordEvent, _
        receivePayment.ChildRecordEvent, salesTaxPaymentCheck.ChildRecordEvent, journalEntry.ChildRecordEvent, _
        transferInventory.ChildRecordEvent, vendorCredit.ChildRecordEvent, inventoryAdjustment.ChildRecordEvent, _
        deposit.ChildRecordEvent, charge.ChildRecordEvent, buildAssembly.ChildRecordEvent, _
        billPaymentCreditCard.ChildRecordEvent, billPaymentCheck.ChildRecordEvent, aRRefundCreditCard.ChildRecordEvent

        RaiseEvent ChildRecordEvent_ChildRecordEvent(_CountSent, _CountTotal)


    End Sub

    ''' <summary>
    ''' Forwards the child table name reported by the same set of objects wired to
    ''' ChildRecordEventFromTable, so a listener can tell which child table the counts above belong
    ''' to.
    ''' </summary>
    Public Sub ChildTableEvent(ByVal _ChildTableName As String) Handles billingRate.ChildTableEvent, _
        unitOfMeasureSet.ChildTableEvent, priceLevel.ChildTableEvent, employee.ChildTableEvent, bill.ChildTableEvent, _
        customer.ChildTableEvent, vendor.ChildTableEvent, itemGroup.ChildTableEvent, itemInventoryAssembly.ChildTableEvent, _
        itemNonInventory.ChildTableEvent, itemOtherCharge.ChildTableEvent, itemSalesTaxGroup.ChildTableEvent, _
        itemService.ChildTableEvent, itemReceipt.ChildTableEvent, invoice.ChildTableEvent, creditMemo.ChildTableEvent, _
        salesReceipt.ChildTableEvent, salesOrder.ChildTableEvent, purchaseOrder.ChildTableEvent, estimate.ChildTableEvent, _
        creditCardCredit.ChildTableEvent, creditCardCharge.ChildTableEvent, check.ChildTableEvent, _
        receivePayment.ChildTableEvent, salesTaxPaymentCheck.ChildTableEvent, journalEntry.ChildTableEvent, _
        transferInventory.ChildTableEvent, vendorCredit.ChildTableEvent, inventoryAdjustment.ChildTableEvent, _
        deposit.ChildTableEvent, charge.ChildTableEvent, buildAssembly.ChildTableEvent, _
        billPaymentCreditCard.ChildTableEvent, billPaymentCheck.ChildTableEvent, aRRefundCreditCard.ChildTableEvent

        RaiseEvent ChildTableEvent_ChildTableEvent(_ChildTableName)


    End Sub

    ''' <summary>
    ''' Relays status text from every table object, including gReports, which has no record-count
    ''' relay.
    ''' </summary>
    Public Sub StatusEventFromTable(ByVal _Status As String) Handles company.StatusEvent, _class.StatusEvent, _
        receivePaymenttoDeposit.StatusEvent, vendorType.StatusEvent, inventorySite.StatusEvent, billingRate.StatusEvent, _
        unitOfMeasureSet.StatusEvent, currency.StatusEvent, dataExtDef.StatusEvent, vehicle.StatusEvent, priceLevel.StatusEvent, _
        toDo.StatusEvent, shipMethod.StatusEvent, salesRep.StatusEvent, salesTaxCode.StatusEvent, paymentMethod.StatusEvent, _
        payrollItemWage.StatusEvent, payrollItemNonWage.StatusEvent, otherName.StatusEvent, customerType.StatusEvent, _
        customerMsg.StatusEvent, jobType.StatusEvent, terms.StatusEvent, employee.StatusEvent, account.StatusEvent, _
        template.StatusEvent, bill.StatusEvent, customer.StatusEvent, vendor.StatusEvent, itemDiscount.StatusEvent, _
        itemFixedAsset.StatusEvent, itemGroup.StatusEvent, itemInventoryAssembly.StatusEvent, itemInventory.StatusEvent, _
        itemNonInventory.StatusEvent, itemOtherCharge.StatusEvent, itemPayment.StatusEvent, itemSalesTaxGroup.StatusEvent, _
        itemSalesTax.StatusEvent, itemService.StatusEvent, itemSites.StatusEvent, itemSubtotal.StatusEvent, _
        itemReceipt.StatusEvent, invoice.StatusEvent, creditMemo.StatusEvent, salesReceipt.StatusEvent, salesOrder.StatusEvent, _
        purchaseOrder.StatusEvent, estimate.StatusEvent, creditCardCredit.StatusEvent, creditCardCharge.StatusEvent, _
        check.StatusEvent, receivePayment.StatusEvent, salesTaxPaymentCheck.StatusEvent, journalEntry.StatusEvent, _
        transferInventory.StatusEvent, timeTracking.StatusEvent, transaction.StatusEvent, transfer.StatusEvent, _
        vehicleMileage.StatusEvent, vendorCredit.StatusEvent, inventoryAdjustment.StatusEvent, deposit.StatusEvent, _
        charge.StatusEvent, buildAssembly.StatusEvent, billPaymentCreditCard.StatusEvent, billPaymentCheck.StatusEvent, _
        aRRefundCreditCard.StatusEvent, listMerger.StatusEvent, workersCompCode.StatusEvent, gReports.StatusEvent, _
        gReportToRun.StatusEvent

        ' The current gCancel value is read as each status arrives and travels with it, so a
        ' listener sees it on every status line without a separate call.
        RaiseEvent StatusEvent_StatusEvent(_Status, gCancel)


    End Sub


    ''' <summary>
    ''' Raises one parameterless CancelEvent_CancelEvent whichever table object cancelled; the
    ''' source object is not passed on to listeners.
    ''' </summary>
    Public Sub CancelEventFromTable() Handles company.CancelEvent, _class.CancelEvent, _
        receivePaymenttoDeposit.CancelEvent, vendorType.CancelEvent, inventorySite.CancelEvent, billingRate.CancelEvent, _
        unitOfMeasureSet.CancelEvent, currency.CancelEvent, dataExtDef.CancelEvent, vehicle.CancelEvent, priceLevel.CancelEvent, _
        toDo.CancelEvent, shipMethod.CancelEvent, salesRep.CancelEvent, salesTaxCode.CancelEvent, paymentMethod.CancelEvent, _
        payrollItemWage.CancelEvent, payrollItemNonWage.CancelEvent, otherName.CancelEvent, customerType.CancelEvent, _
        customerMsg.CancelEvent, jobType.CancelEvent, terms.CancelEvent, employee.CancelEvent, account.CancelEvent, _
        template.CancelEvent, bill.CancelEvent, customer.CancelEvent, vendor.CancelEvent, itemDiscount.CancelEvent, _
        itemFixedAsset.CancelEvent, itemGroup.CancelEvent, itemInventoryAssembly.CancelEvent, itemInventory.CancelEvent, _
        itemNonInventory.CancelEvent, itemOtherCharge.CancelEvent, itemPayment.CancelEvent, itemSalesTaxGroup.CancelEvent, _
        itemSalesTax.CancelEvent, itemService.CancelEvent, itemSites.CancelEvent, itemSubtotal.CancelEvent, _
        itemReceipt.CancelEvent, invoice.CancelEvent, creditMemo.CancelEvent, salesReceipt.CancelEvent, salesOrder.CancelEvent, _
        purchaseOrder.CancelEvent, estimate.CancelEvent, creditCardCredit.CancelEvent, creditCardCharge.CancelEvent, _
        check.CancelEvent, receivePayment.CancelEvent, salesTaxPaymentCheck.CancelEvent, journalEntry.CancelEvent, _
        transferInventory.CancelEvent, timeTracking.CancelEvent, transaction.CancelEvent, transfer.CancelEvent, _
        vehicleMileage.CancelEvent, vendorCredit.CancelEvent, inventoryAdjustment.CancelEvent, deposit.CancelEvent, _
        charge.CancelEvent, buildAssembly.CancelEvent, billPaymentCreditCard.CancelEvent, billPaymentCheck.CancelEvent, _
        aRRefundCreditCard.CancelEvent, listMerger.CancelEvent, workersCompCode.CancelEvent, gReports.CancelEvent, _
        gReportToRun.CancelEvent


        RaiseEvent CancelEvent_CancelEvent()


    End Sub

    ''' <summary>
    ''' Public entry through which a caller hands a cancel value to SetGCancelVariable.
    ''' </summary>
    Public Sub SetCancelVariable(ByRef _value As Boolean)
        SetGCancelVariable(_value)
    End Sub

    Public Function GetQuickBooksPath() As String

        ' Thin public wrapper returning whatever path GetQBWPath finds.
        GetQuickBooksPath = GetQBWPath()

    End Function
    Public Function TerminateQuickBooks() As Boolean
        ' Returns KillQuickBooks's result to the caller; RunTask calls KillQuickBooks directly and
        ' does not look at the result.
        TerminateQuickBooks = KillQuickBooks()
    End Function

    ''' <summary>
    ''' This brings the database schema up to version 8 and records that version in the saved
    ''' config, the console's own file when it gave one.
    ''' </summary>
    Private Sub ValidateDatabase(ByVal _ConfigFilePathForLSConsole As String)

        Try
            ' Without a database connection nothing is created and the version is neither stamped
            ' nor saved, so the same check runs again on the next task.
            If OpenDatabaseConnection() = False Then Exit Sub
            Dim fld As String = ""
            Dim val As Object = 0

            ' gSDKDBVer must already hold the schema's stored version, which RunTask sets before
            ' calling here. Example: a stored version of 3 creates error_table and the three
            ' tables below, 5 creates only those three, and 7 or more creates nothing but is still
            ' stamped 8.
            If gSDKDBVer < 4 Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "error_table", gConnectionString)
            End If
            If gSDKDBVer < 7 Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "setcredit", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "txndeleted", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "listdeleted", gConnectionString)

            End If
            ' The stamp is written whatever the starting version, so a schema that reported a
            ' version above 8 is set to 8 as well.
            gDatabaseSchema.SDKDBVer = 8
            gLSConfig.databases.UpdateDatabase(gDatabaseSchema)
            gLSConfig.Save(_ConfigFilePathForLSConsole)
            ' Loading right after saving re-reads the file just written, so gLSConfig reflects the
            ' saved state before the task runs.
            gLSConfig.Load(False, "", _ConfigFilePathForLSConsole)
            CloseDatabaseConnection()

        Catch ex As Exception
            ' The error is logged and not rethrown, so RunTask goes on to run the task even when a
            ' table could not be created or the config not saved.
            CloseDatabaseConnection()

            glog.LogEntry(gError, ex.Message & ". Method: ValidateDatabase", gMyName)


        End Try
    End Sub
    ''' <summary>
    ''' Runs one configured task by name. _ConfigFilePathForLSConsole is used only when
    ''' _runByConsole is True; otherwise the default config is loaded and ValidateDatabase gets an
    ''' empty path.
    ''' </summary>
    Public Sub RunTask(ByVal _taskName As String,
                       ByVal _AccessCode As String,
                       Optional ByVal _runByConsole As Boolean = False,
                       Optional ByVal isTrialMode As Boolean = False,
                       Optional ByRef _ConfigFilePathForLSConsole As String = "")


        Try

            ' The access code is checked before any global is reset, so a rejected call leaves the
            ' previous run's state untouched and raises TaskErrorEvent without the shared cleanup
            ' below.
            If Not UnEncrypterAccessCode(_AccessCode) Then
                glog.LogEntry(gError, "The Access Code supplied is incorrect. Method: RunTask", gMyName)
                RaiseEvent TaskErrorEvent(("The Access Code supplied is incorrect. Method: RunTask" & _taskName))
                Exit Sub
            End If

            ' The lists and flags the table routines share are module-level, so each run replaces
            ' them here and keys or links collected by an earlier task do not carry into this one.
            gIsTrialMode = isTrialMode
            gTableNameTracing = ""
            gTableHasRecords = False
            gConnected = False
            gErrorList = New List(Of ErrorClass)
            gLSConfig = New IxlaTraConfig
            ' Only a console run with a non-empty path loads a specific file; a console run with
            ' an empty path and every non-console run use the default Load.
            If _runByConsole = True Then
                Select Case _ConfigFilePathForLSConsole 'LSConsole sends the value "_ConfigFilePathForLSConsole" to create a new copy of the config file
                    Case ""

                        Call gLSConfig.Load()
                    Case Else
                        Call gLSConfig.Load(False, "", _ConfigFilePathForLSConsole)
                End Select
            Else
                Call gLSConfig.Load()
            End If


            gTxnLineItemIDKEY = New List(Of String)
            gReportColumns = New List(Of String)
            gTxnBillLinkedIDKEY = New List(Of String)
            gVendorLinkedToBill = New List(Of String)
            gTxnBillAppliedToTxnIDKEY = New List(Of String)
            gCustomerLinkedToInvoice = New List(Of String)
            gReceivePaymentListLinkedToInvoice = New List(Of ReceivePayment)
            gInvoiceListLinkedToSalesOrder = New List(Of Invoice)
            gTxnLineItemIDKEY = New List(Of String)
            gPurchaseOrderTxnIDsLinkedToItemReceipts = New List(Of String)
            gPurchaseOrderTxnIDsAppliedFromReceivePayment = New List(Of String)
            gRunByConsole = _runByConsole

            gIDKEYListFromComputer = New List(Of String)
            ' gTaskStatus carries the task name for status reporting during the run.
            gTaskStatus = New TaskStatus
            gTaskStatus.TaskName = _taskName
            gTask = New Task
            gTask = gLSConfig.tasks.ItemExists(_taskName) 'find task
            gTaskReportList = New List(Of String)
            ' A missing task or database only sets gStatusMessage; control then falls past the
            ' nested If blocks to the shared error handling after them.
            If gTask Is Nothing Then
                gStatusMessage = "There is no task with that name."

            Else
            gDatabaseSchema = gLSConfig.databases.ItemExists(gTask.DatabaseName)
            If gDatabaseSchema Is Nothing Then
                gStatusMessage = "There is no database with that name."

            Else

                ' The two operation-field flags are always set as opposites, both chosen by the
                ' one SetOperationFieldToResult config switch.
                If gLSConfig.SetOperationFieldToResult = True Then
                    gSetOperationFieldToResult = True
                    gSetOperationFieldToNULL = False
                Else
                    gSetOperationFieldToResult = False
                    gSetOperationFieldToNULL = True
                End If


                ' Called on every run that found both its task and database, before any QuickBooks
                ' work starts here.
                Call DeleteFile_ErrorConnectingToQuickBooks()

                ' Config switches are copied into globals once per run, so the routines called
                ' below can read them as globals for the whole task.
                gSupportUserDataField = gLSConfig.SupportUserDataField
                gPopulateMultiThreading = gLSConfig.PopulateMultiThreading
                gCreateSDKCoreLogFileOnEachTaskRun = gLSConfig.CreateSDKCoreLogFileOnEachTaskRun
                gKillQuickBooksBeforeRunTask = gLSConfig.KillQuickBooksBeforeRunTask
                gPrintCustomFieldName = gLSConfig.PrintCustomFieldName
                ' gSDKDBVer is taken from the schema here; ValidateDatabase depends on it and is
                ' only called after this point.
                gSDKDBVer = gDatabaseSchema.SDKDBVer
                gCreateTablesFromScratch = gLSConfig.CreateTablesFromScratch
                gSortRecordsBySeqNum = gLSConfig.SortRecordsBySeqNum
                gForceUpdateToQuickBooks = gLSConfig.ForceUpdateToQuickBooks
                ' The mapped location is looked up in the config's company file list by the task's
                ' company file path.
                gCompanyFileMappedLocation = gLSConfig.companyFiles.ItemExistsByCompanyPath(gTask.CompanyFilePath).MappedLocation
                gDontUpdateHistoryTable = gLSConfig.DontUpdateHistoryTable
                gKillQuickBooksTask = gLSConfig.KillQuickBooksTask
                gSetWaitingToConnectToQuickBooksThread = gLSConfig.SetWaitingToConnectToQuickBooksThread
                gSetLSDataQBAddedQBUpdated = gLSConfig.SetLSDataQBAddedQBUpdated
                ' These two switches come from the task itself, not from the global config.
                gSupportSubTablesPopulate = gTask.SupportSubTablesPopulate
                gBulkImport = gTask.BulkImport
                gSendDeletedRecordsToDatabase = gLSConfig.SendDeletedRecordsToDatabase
                gDeleteDeletedRecordsFromDatabase = gLSConfig.DeleteDeletedRecordsFromDatabase
                gAddExtraLoggingToSDKCore = gLSConfig.AddExtraLoggingToSDKCore
                gHandlesDeletedTxnFromQB = gLSConfig.HandlesDeletedTxnFromQB
                gIncludeItemsAndLinkedTxns = gLSConfig.IncludeItemsAndLinkedTxns


                    If gTask.Tables.Count > 1 Then ' if there is only one table to run then do not order by table for performance
                        ' Remove followed by Add moves each named table, when present, to the end
                        ' in the order written here, while the other tables keep their relative
                        ' order at the front. Example: Invoice, Account, Customer becomes Account,
                        ' Customer, Invoice, since Customer is moved first and Invoice later.
                        If gTask.Tables.Remove("Customer") = True Then
                            gTask.Tables.Add("Customer")

                        End If
                        If gTask.Tables.Remove("Estimate") = True Then
                            gTask.Tables.Add("Estimate")

                        End If
                        If gTask.Tables.Remove("Vendor") = True Then
                            gTask.Tables.Add("Vendor")

                        End If
                        If gTask.Tables.Remove("Item Inventory") = True Then
                            gTask.Tables.Add("Item Inventory")

                        End If
                        If gTask.Tables.Remove("Item Non Inventory") = True Then
                            gTask.Tables.Add("Item Non Inventory")

                        End If
                        If gTask.Tables.Remove("Invoice") = True Then
                            gTask.Tables.Add("Invoice")

                        End If
                        If gTask.Tables.Remove("Purchase Order") = True Then
                            gTask.Tables.Add("Purchase Order")

                        End If

                        If gTask.Tables.Remove("Sales Order") = True Then
                            gTask.Tables.Add("Sales Order")

                        End If
                        If gTask.Tables.Remove("Receive Payment") = True Then
                            gTask.Tables.Add("Receive Payment")

                        End If
                        If gTask.Tables.Remove("Item Receipt") = True Then
                            gTask.Tables.Add("Item Receipt")
                        End If
                        ' Bill is moved last, so when present it ends up as the final entry of the
                        ' list.
                        If gTask.Tables.Remove("Bill") = True Then
                            gTask.Tables.Add("Bill")
                        End If

                    End If

                    ' TablesNotRun starts empty on every run.
                    gTask.TablesNotRun = New List(Of String)

                    If _runByConsole = True Then
                        ' Only console runs log a start entry; the last argument passes the
                        ' per-run log file switch read above.
                        glog.LogEntry(gInfo, "Starting task: " & _taskName & ". From the Console", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)

                    End If

                    ' This start is paired with the end call after the operation and the one in
                    ' the Catch, so QuickBooks is ended after both success and exception; the
                    ' missing-task path never reaches this start.
                    If gLSConfig.RunningOnTerminalServer = True Then
                        StartQuickBooksForTerminalServer()

                    End If
                    ' Runs after gSDKDBVer and gDatabaseSchema are set; a non-console run passes
                    ' an empty path.
                    ValidateDatabase(If(_runByConsole, _ConfigFilePathForLSConsole, ""))

                    If gKillQuickBooksBeforeRunTask = True Then
                        ' The Boolean result of KillQuickBooks is not checked; the operation runs
                        ' either way.
                        KillQuickBooks()


                    End If


                    ' RefreshDatabaseAndUpdateQuickBooks and UpdateQuickBooks call the same routines. They
                    ' differ only in gRefreshDatabase, which is True for the first and False for
                    ' the second. ForceUpdateToQuickBooks in the config chooses the forced routine
                    ' for both.
                    Select Case gTask.Operation
                        Case TaskOperation.RefreshDatabaseAndUpdateQuickBooks 'Update Add to QuickBooks
                            gRefreshDatabase = True

                            If gForceUpdateToQuickBooks = True Then
                                Call ForceUpdateQuickBooks(_taskName, _AccessCode)

                            Else
                                Call UpdateQuickBooks(_taskName, _AccessCode)
                            End If

                        Case TaskOperation.Populate    'Populate Database
                            ' Populate and PopulateReport leave gRefreshDatabase at whatever value
                            ' it already holds.
                            Call Populate(_taskName, _AccessCode)
                        Case TaskOperation.Refresh    'Refresh Database
                            gRefreshDatabase = True
                            Call RefreshDatabaseFromQB(_taskName, _AccessCode)
                        Case TaskOperation.PopulateReport
                            Call PopulateReport(_taskName, _AccessCode)
                        Case TaskOperation.UpdateQuickBooks 'Update only QuickBooks
                            gRefreshDatabase = False
                            If gForceUpdateToQuickBooks = True Then
                                Call ForceUpdateQuickBooks(_taskName, _AccessCode)
                            Else
                                Call UpdateQuickBooks(_taskName, _AccessCode)
                            End If


                    End Select
                    ' An operation matching no Case runs nothing and still takes this normal exit.
                    gTableNameTracing = ""

                    If gLSConfig.RunningOnTerminalServer = True Then
                        EndQuickBooksForTerminalServer()

                    End If
                    ' Exiting here keeps a completed task out of the error handling that follows.
                    Exit Sub
                End If
            End If


            ' Reached only when the task or database was not found; gStatusMessage holds the
            ' reason, which goes to the log, the email and TaskErrorEvent alike. gTaskReportList
            ' was reset above, so no table has added to it by this point.
            gTableNameTracing = ""
            StatusUpdate("Error")
            glog.LogEntry(gError, gStatusMessage & ". Method: RunTask", gMyName)
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & gStatusMessage, gTaskReportList)
            SendErrorListToDatabase()
            CloseQBConnection()
            CloseDatabaseConnection()

            RaiseEvent TaskErrorEvent(("Error running task: " & _taskName & ". " & gStatusMessage))

        Catch ex As Exception
            ' Any exception from the steps above lands here. Error list and connections are
            ' handled before the status update and the terminal-server end, no email is sent, and
            ' TaskErrorEvent carries the exception message instead of gStatusMessage.
            gTableNameTracing = ""

            SendErrorListToDatabase()
            CloseQBConnection()
            CloseDatabaseConnection()
            StatusUpdate("Error")
            If gLSConfig.RunningOnTerminalServer = True Then
                EndQuickBooksForTerminalServer()

            End If

            glog.LogEntry(gError, ex.Message & ". Method: RunTask", gMyName)
            RaiseEvent TaskErrorEvent(("Error running task: " & _taskName & ". " & ex.Message))
        End Try


    End Sub
    ''' <summary>
    ''' PopulateErrorTables is wrapped so that a failure while writing errors is only logged; both
    ''' error paths in RunTask call this before closing connections, so the closes and
    ''' TaskErrorEvent still follow.
    ''' </summary>
    Private Sub SendErrorListToDatabase()

        Try
            PopulateErrorTables()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendErrorListToDatabase", gMyName)

        End Try

    End Sub

End Class
