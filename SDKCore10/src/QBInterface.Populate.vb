Imports System.IO
Imports System.Threading

Imports Enumerations
'Imports Interop.QBXMLRP2
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class QBInterface

#Region "Populate"

    ''' <summary>Construct populate request and run it</summary>
    ''' <param name="_taskName">The name of the task to run.</param>
    ''' <param name="_AccessCode">The access code used to connect to QuickBooks.</param>
    Private Sub Populate(_taskName As String, _AccessCode As String)
        ' The outer Catch repeats the ErrorExit cleanup but reports ex.Message instead of
        ' gStatusMessage.
        Try
            'Fire the task start event
            RaiseEvent TaskStartEvent(_taskName)

            ' Debug.Print only produces output in builds where DEBUG is defined.
            Debug.Print("Starting task " + _taskName + ": " + DateTime.Now.ToShortDateString + " " + DateTime.Now.ToLongTimeString)

            glog.LogEntry(gInfo, ("Starting task: " + _taskName + ". Populating database from QuickBooks."), gMyName, gCreateSDKCoreLogFileOnEachTaskRun)

            'Indicate to the UI that the task has started
            RaiseEvent StatusEvent_StatusEvent("Starting task: " + _taskName + ".", gCancel)
            'Check append data value in gTask
            If gTask.AppendData = True Then
                ' An empty value means existing rows are kept. "del" means rows are deleted before
                ' loading, which only happens when not appending and the user data field is not
                ' supported.
                gAppendData = ""
            ElseIf gTask.AppendData = False Then
                If gSupportUserDataField = True Then
                    ' With the user data field supported, rows are kept even when the task does
                    ' not append.
                    gAppendData = ""
                Else
                    gAppendData = "del"  'del sql statement
                End If
            End If

            'Indicate to the UI that we are connecting to QuickBooks
            RaiseEvent StatusEvent_StatusEvent("Connecting to QuickBooks.", gCancel)

            'Connect to QuickBooks
            AccessCodeRet = _AccessCode
            ' Both the waiting thread and the connect thread are joined. The result is taken
            ' from gConnected once the connect attempt has finished.
            If gSetWaitingToConnectToQuickBooksThread = True Then
                Dim ConnectToQuickBooksThread As New Thread(AddressOf ConnectToQuickBooks)
                ConnectToQuickBooksThread.Start()
                WaitingToConnectToQuickBooksThread = New Thread(AddressOf WaitingToConnectToQuickBooks)
                WaitingToConnectToQuickBooksThread.Start()
                WaitingToConnectToQuickBooksThread.Join()
                ConnectToQuickBooksThread.Join()
                ' On this path no NewError entry is added, so the error list sent at ErrorExit may
                ' not include the connection failure.
                If gConnected = False Then
                    gConnectionErrorMessage = "Error connecting to QuickBooks."
                    glog.LogEntry(gError, ("Error connecting to QuickBooks. " + gConnectionErrorMessage), gMyName, False)
                    gStatusMessage = gConnectionErrorMessage
                    GoTo ErrorExit
                End If
            Else
                ' The message logged is whatever gConnectionErrorMessage holds after ConnectToQB
                ' returns.
                Dim cn As Boolean = ConnectToQB(_AccessCode, gTask.CompanyFilePath)
                If cn = False Then
                    glog.LogEntry(gError, ("Error connecting to QuickBooks. " + gConnectionErrorMessage), gMyName, False)
                    gStatusMessage = gConnectionErrorMessage
                    NewError(_taskName, "Method: Populate", gStatusMessage, "")
                    GoTo ErrorExit
                End If
            End If

            ' Both connection branches fall through to here only on success.
            glog.LogEntry(gInfo, "Connected To QuickBooks.", gMyName, False)
            RaiseEvent StatusEvent_StatusEvent("Connected To QuickBooks.", gCancel)


            'Open a database connection
            If OpenDatabaseConnection() = False Then GoTo ErrorExit

            'Get the region and company location from QuickBooks company preferences and place it in a global variables.
            'This data is used in populating the tables and in the querycontext module.
            GetCompanyPreferences()
            'Get QB settings from the database settings table
            GetQuickBooksSetting()
            'Get sql data extension definitions from quickbooks
            GetDataExtDefFromQB()

            'Set the task start time
            gTaskStartTime = DateTime.Now

            'Zero row counters
            Dim rowsAdded As Integer = 0
            ' These task totals add up the per-table globals and are written once at SuccessExit.
            Dim rowsUpdated As Integer = 0
            Dim rowsDeleted As Integer = 0

            'Update the task execution history table. That is we are marking the start of the task. Nothing has been processed yet.
            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, "", gTaskStartTime.ToString, "", gTaskStartTime.ToString)

            'Process each table
            For Each TableName As String In gTask.Tables
                ' Any exception while preparing or populating a table is logged and the table is
                ' handled below as a failed table.
                Try
                    'Reset these global variables
                    gRowsAdded = 0
                    ' The totals at the end of the loop and the history rows read these globals,
                    ' so they must start at zero or the previous table's counts would be counted
                    ' again.
                    gRowsUpdated = 0
                    gRowsDeleted = 0
                    gTraceFileCount = 0
                    gResponse = ""
                    gResponseQBError = ""
                    'Store the table name in a global variable
                    gCurrentTableNameDB = TableName
                    gCurrentTableNameQB = TableName
                    gCurrentTableNameDB = gTableList.GetTableByName(TableName).TableNameDB
                    gCurrentTableNameQB = gTableList.GetTableByName(TableName).TableNameQB
                    'Reset the internal error marker
                    gInternalQuickBooksError = False
                    'Initialize the idkey list. This is a list that holds
                    'all the idkey for all QuickBooks entities during a populate.
                    gPopulateByIDKEY_List = New List(Of String)

                    'Indicate the table that is being updating on the UI
                    RaiseEvent TableEvent(TableName)


                    'Make sure that the database connection is open. If not, try to open it.
                    If gConnectionOpen = False Then
                        ' Only one reconnect is tried per table. On failure the table is skipped
                        ' without a history row or a TablesNotRun entry, and the next table will
                        ' try again.
                        glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open.", gMyName, False)
                        glog.LogEntry(gInfo, ("IxlaTraDesktop will try to reconnect to the database: " & gDatabaseSchema.DbName), gMyName, False)
                        'IxlaTra Desktop will try to reconnect to the database
                        Dim reconnected As Boolean = OpenDatabaseConnection()
                        If reconnected = False Then
                            glog.LogEntry(gError, "IxlaTraDesktop cannot connect to the database. The connection must be valid and open. Table: " + TableName + " didn't run because IxlaTra Desktop cannot connect to the database", gMyName, False)
                            Continue For   'Get next table
                        End If
                    End If
                    'Set the current table processing start time
                    gTableStartTime = DateTime.Now

                    'Run the populate method for a given table. The populate method will call the appropriate function for each entity type populate.
                    ' Reset per table, so a name with no case below counts as not run instead of
                    ' keeping the result of the previous table.
                    gTaskOperationResponse = False
                    Select Case TableName
                        ' Names must match these strings exactly.
                        Case "Company"
                            gTaskOperationResponse = [company].Populate
                        Case "Class"
                            gTaskOperationResponse = _class.Populate
                        Case "Receive Payment to Deposit"
                            gTaskOperationResponse = receivePaymenttoDeposit.Populate
                        Case "Vendor Type"
                            gTaskOperationResponse = vendorType.Populate
                        Case "Inventory Site"
                            gTaskOperationResponse = inventorySite.Populate
                        Case "Billing Rate"
                            gTaskOperationResponse = billingRate.Populate
                        Case "Unit Of Measure Set"
                            gTaskOperationResponse = unitOfMeasureSet.Populate
                        Case "Currency"
                            gTaskOperationResponse = currency.Populate
                        Case "Vehicle"
                            gTaskOperationResponse = vehicle.Populate
                        Case "Price Level"
                            gTaskOperationResponse = priceLevel.Populate
                        Case "To Do"
                            gTaskOperationResponse = toDo.Populate
                        Case "Ship Method"
                            gTaskOperationResponse = shipMethod.Populate
                        Case "Sales Rep"
                            gTaskOperationResponse = salesRep.Populate
                        Case "Sales Tax Code"
                            gTaskOperationResponse = salesTaxCode.Populate
                        Case "Payment Method"
                            gTaskOperationResponse = paymentMethod.Populate
                        Case "Payroll Item Wage"
                            gTaskOperationResponse = payrollItemWage.Populate
                        Case "Payroll Item Non Wage"
                            gTaskOperationResponse = payrollItemNonWage.Populate
                        Case "Other Name"
                            gTaskOperationResponse = otherName.Populate
                        Case "Customer Type"
                            gTaskOperationResponse = customerType.Populate
                        Case "Customer Message"
                            gTaskOperationResponse = customerMsg.Populate
                        Case "Job Type"
                            gTaskOperationResponse = jobType.Populate
                        Case "Terms"
                            gTaskOperationResponse = terms.Populate
                        Case "Employee"
                            gTaskOperationResponse = employee.Populate
                        Case "Account"
                            gTaskOperationResponse = account.Populate()
                        Case "Template"
                            gTaskOperationResponse = template.Populate
                        Case "Bill"
                            gTaskOperationResponse = bill.Populate
                        Case "Customer"
                            gTaskOperationResponse = [customer].Populate()
                        Case "Vendor"
                            gTaskOperationResponse = vendor.Populate()
                        Case "Item Discount"
                            gTaskOperationResponse = itemDiscount.Populate()
                        Case "Item Fixed Asset"
                            gTaskOperationResponse = itemFixedAsset.Populate()
                        Case "Item Group"
                            gTaskOperationResponse = itemGroup.Populate()
                        Case "Item Inventory Assembly"
                            gTaskOperationResponse = itemInventoryAssembly.Populate()
                        Case "Item Inventory"
                            gTaskOperationResponse = itemInventory.Populate()
                        Case "Item Non Inventory"
                            gTaskOperationResponse = itemNonInventory.Populate()
                        Case "Item Other Charge"
                            gTaskOperationResponse = itemOtherCharge.Populate
                        Case "Item Payment"
                            gTaskOperationResponse = itemPayment.Populate
                        Case "Item Sales Tax Group"
                            gTaskOperationResponse = itemSalesTaxGroup.Populate
                        Case "Item Sales Tax"
                            gTaskOperationResponse = itemSalesTax.Populate
                        Case "Item Service"
                            gTaskOperationResponse = itemService.Populate
                        Case "Item Sites"
                            gTaskOperationResponse = itemSites.Populate()
                        Case "Item Subtotal"
                            gTaskOperationResponse = itemSubtotal.Populate()
                        Case "Item Receipt"
                            gTaskOperationResponse = itemReceipt.Populate()
                        Case "Invoice"
                            gTaskOperationResponse = [invoice].Populate()
                        Case "Credit Memo"
                            gTaskOperationResponse = creditMemo.Populate()
                        Case "Sales Receipt"
                            gTaskOperationResponse = salesReceipt.Populate()
                        Case "Sales Order"
                            gTaskOperationResponse = salesOrder.Populate
                        Case "Purchase Order"
                            gTaskOperationResponse = purchaseOrder.Populate()
                        Case "Estimate"
                            gTaskOperationResponse = estimate.Populate()
                        Case "Credit Card Credit"
                            gTaskOperationResponse = creditCardCredit.Populate
                        Case "Credit Card Charge"
                            gTaskOperationResponse = creditCardCharge.Populate
                        Case "Check"
                            gTaskOperationResponse = [check].Populate()
                        Case "Receive Payment"
                            gTaskOperationResponse = receivePayment.Populate
                        Case "Sales Tax Payment Check"
                            gTaskOperationResponse = salesTaxPaymentCheck.Populate
                        Case "Journal Entry"
                            gTaskOperationResponse = journalEntry.Populate
                        Case "Transfer Inventory"
                            gTaskOperationResponse = transferInventory.Populate
                        Case "Time Tracking"
                            gTaskOperationResponse = timeTracking.Populate
                        Case "Transaction"
                            gTaskOperationResponse = [transaction].Populate
                        Case "Transfer"
                            gTaskOperationResponse = transfer.Populate
                        Case "Vehicle Mileage"
                            gTaskOperationResponse = vehicleMileage.Populate
                        Case "Vendor Credit"
                            gTaskOperationResponse = vendorCredit.Populate
                        Case "Inventory Adjustment"
                            gTaskOperationResponse = inventoryAdjustment.Populate
                        Case "Deposit"
                            gTaskOperationResponse = deposit.Populate
                        Case "Charge"
                            gTaskOperationResponse = charge.Populate
                        Case "Build Assembly"
                            gTaskOperationResponse = buildAssembly.Populate
                        Case "Bill Payment Credit Card"
                            gTaskOperationResponse = billPaymentCreditCard.Populate
                        Case "Bill Payment Check"
                            gTaskOperationResponse = billPaymentCheck.Populate
                        Case "AR Refund Credit Card"
                            gTaskOperationResponse = aRRefundCreditCard.Populate
                        Case "Workers Comp Code"
                            ' Below schema version 6 this table is not populated and, as with an
                            ' unmatched name, counts as not run.
                            If gSDKDBVer > 5 Then
                                gTaskOperationResponse = workersCompCode.Populate()
                            End If
                    End Select
                    'Set the current table processing end time
                    gTableEndTime = DateTime.Now

                Catch ex As Exception
                    glog.LogEntry(gError, ("Error populating table: " + TableName + ". " + ex.Message + ". Method: Populate"), gMyName, False)
                    NewError(TableName, "Method: Populate", ex.Message, "")
                    'Record the table as failed
                    gTaskOperationResponse = False
                    gTableEndTime = DateTime.Now
                End Try

                'Create the history table status
                Dim strTemp As String = ""
                ' A failed table is stored as ".Populate Failed"; a successful table gets
                ' "Populate Success".
                If gTaskOperationResponse = False Then
                    'Task didn't run on a particular table
                    'Lets check if there's any errors being generated by the populate process
                    For Each ErrorEntity As ErrorClass In gErrorList
                        ' Errors are matched on the QuickBooks table name, not the database name,
                        ' and only the first matching "Populating" error is used.
                        If ErrorEntity.TableName = gCurrentTableNameQB Then
                            If ErrorEntity.FunctionFail = "Populating" Then
                                strTemp = _
                                    strTemp + ".Populate Failed"
                                Exit For
                            End If
                        End If
                    Next
                    If strTemp = "" Then strTemp = ".Populate Failed"
                Else
                    strTemp = _
                        strTemp + "Populate Success"
                End If

                'Update tables and history tables if the task succeeded on the table and any adds, updates or deletes were made
                If gTaskOperationResponse = True Then
                    ' A table that succeeds with no rows changed writes no per-table history row
                    ' and raises no TableCompleted event.
                    If (gRowsAdded <> 0 Or gRowsUpdated <> 0 Or gRowsDeleted <> 0) Then
                        'Get the plural of gSDKTableName
                        Dim strSDKTableName As String = gCurrentTableNameDB
                        ' Example: "check" becomes "checks", "transaction" becomes "transactions",
                        ' "currency" becomes "currencies". Every other name is used unchanged.
                        If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                            'For example, lssdk.transactions, lssdk.checks
                            strSDKTableName = strSDKTableName + "s"
                        ElseIf gCurrentTableNameDB = "currency" Then
                            'This is in case we forget to add this entry to the above pluralization code
                            strSDKTableName = "currencies"
                        End If
                        'Update history table
                        UpdateHistoryTable(strSDKTableName, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRowsAdded, gRowsUpdated, gRowsDeleted, strTemp, gTableStartTime.ToString, gTableEndTime.ToString)
                        'Indicate the table that has run with success and any rows added, updated or deleted
                        RaiseEvent TableCompleted(strSDKTableName, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRowsAdded, gRowsUpdated, gRowsDeleted)
                    End If
                End If
                ' This follows the same pluralization rule as the success branch, so the same
                ' table name is used in the failure history row.
                If gTaskOperationResponse = False Then
                    'Execution of the task failed on a table.
                    'Get the plural of gSDKTableName
                    Dim strSDKTableName As String = gCurrentTableNameDB
                    If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Then
                        'For example, lssdk.transactions, lssdk.checks
                        strSDKTableName = strSDKTableName + "s"
                    ElseIf gCurrentTableNameDB = "currency" Then
                        'This is in case we forget to add this entry to the above pluralization code
                        strSDKTableName = "currencies"
                    End If

                    'Shut off table history updates. This flag allows a system that can't connect to QuickBooks to operate
                    'with the scheduler against things like reports (sales summary) to access and update things like customers. After customers
                    'are pulled into the accounting database and information is updated, it can be pushed up to a Web-only server or be used locally by a Web
                    'server.
                    If gDontUpdateHistoryTable = True Then
                        ' This flag is only consulted for failed tables; successful tables with
                        ' changes always write their history row.
                        glog.LogEntry(gInfo, "Table name: " + strSDKTableName + ". RowsAdded: 0. RowsUpdated: 0. RowsDeleted: 0", gMyName, False)
                    Else
                        UpdateHistoryTable(strSDKTableName, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, strTemp, gTableStartTime.ToString, gTableEndTime.ToString)
                    End If
                    ' Only tables whose populate returned False are listed here; tables skipped by
                    ' Continue For are not.
                    gTask.TablesNotRun.Add(TableName)
                End If

                'Increment the totals for the task
                rowsAdded += gRowsAdded
                rowsUpdated += gRowsUpdated
                rowsDeleted += gRowsDeleted

                'Display on the log screen
                gTaskReportList.Add("Table name: " + gCurrentTableNameQB + ". RowsAdded: " + gRowsAdded.ToString + ". RowsUpdated: " + gRowsUpdated.ToString + ". RowsDeleted: " + gRowsDeleted.ToString)

                'Handle a cancel event
                If gCancel = True Then
                    ' Cancel is only checked after a table finishes, so the running table is never
                    ' interrupted. This path exits before SuccessExit, so no end-of-task history
                    ' row is written.
                    SendErrorListToDatabase()
                    StatusUpdate("Cancelled")
                    SendEmailNotification(False, True, "Cancelled by user: " + Environment.UserName + " at: " + DateTime.Now.ToString(), gTaskReportList)
                    glog.LogEntry(gInfo, ("Task: " + _taskName + " cancelled by user: " & Environment.UserName + " at: " & DateTime.Now.ToString), gMyName, False)
                    ' Reset so the next run does not start already cancelled.
                    gCancel = False 'set flag back to false
                    CloseQBConnection()
                    CloseDatabaseConnection()

                    RaiseEvent TaskCancelledEvent(DateTime.Now.ToString)
                    Exit Sub
                End If
            Next
' Reached only when the table loop finishes without a cancel.
SuccessExit:
            'Update the task execution history table. That is we are marking the end of the task.
            Dim strTaskTemp As String = ""

            'if the task had a probem, we might want to report that to the user in the alert UI
            gTaskEndTime = DateTime.Now
            ' Any error in gErrorList counts, not only errors from a populate, so a table-level
            ' success can still end as "Completed with errors".
            If gErrorList.Count > 0 Then
                'Errors are written to the error file already within the RaiseErrorEvent method of the QBInterface class
                Me.StatusUpdate("Completed with errors. Check the error_table/SDKCore.txt, please!")
                strTaskTemp = "Completed with errors. Check the error table"
            Else
                Me.StatusUpdate("Completed")
                strTaskTemp = "Completed"
            End If
            'Place in history table
            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), rowsAdded, rowsUpdated, rowsDeleted, strTaskTemp, gTaskStartTime.ToString, gTaskEndTime.ToString, gTaskEndTime.ToString)

            ' The e-mail goes out before the error list is sent and before both connections close.
            SendEmailNotification(True, False, "", gTaskReportList)

            'Send errors to the database
            SendErrorListToDatabase()

            'Disconnect from QuickBooks
            CloseQBConnection()
            'Close database connection
            CloseDatabaseConnection()

            'Write message to UI log
            Dim msg As String = ""
            If gErrorList.Count > 0 Then
                msg = "Completed with errors at: " + DateTime.Now.ToString + ". Check the error_table/SDKCore.txt, please!"
            Else
                msg = "Completed at: " + DateTime.Now.ToString
            End If
            RaiseEvent TaskCompletedEvent(msg)
            ' Without this exit, execution would fall through into the ErrorExit block.
            Exit Sub
' Reached by GoTo from the connection steps. Both connections are closed here even when one was
' never opened. No end-of-task history row is written on this path.
ErrorExit:
            'Send errors to the database
            SendErrorListToDatabase()

            StatusUpdate("Error")
            glog.LogEntry(gError, (gStatusMessage + ". Method: Populate"), gMyName, False)
            SendEmailNotification(False, True, "Error running task: " + _taskName + ". " + gStatusMessage, gTaskReportList)

            'Disconnect from QuickBooks
            CloseQBConnection()
            'Close database connection
            CloseDatabaseConnection()

            ' This event is raised last, after both connections are closed.
            RaiseEvent TaskErrorEvent("Error running task: " + _taskName + ". " + gStatusMessage)
            Exit Sub
        Catch ex As Exception
            'Send errors to the database
            SendErrorListToDatabase()

            StatusUpdate("Error")
            ' gStatusMessage is not used here, so the log shows the exception text only.
            glog.LogEntry(gError, (ex.Message + ". Method: Populate"), gMyName, False)
            SendEmailNotification(False, True, "Error running task: " + _taskName + ". " + ex.Message, gTaskReportList)

            'Disconnect from QuickBooks
            CloseQBConnection()
            'Close database connection
            CloseDatabaseConnection()

            RaiseEvent TaskErrorEvent("Error running task: " + _taskName + ". " + ex.Message)
            Exit Sub
        End Try

    End Sub


#End Region

End Class
