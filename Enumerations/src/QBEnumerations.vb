''' <summary>
''' Builds every coded option list when constructed. Each instance holds its own 45 lists, one per
''' EnumType. Codes belong to a single list: the same word can carry a different code in another
''' list.
''' </summary>
Public Class QBEnumerations

    ''' <summary>
    ''' Public and writable, so outside code can add, remove or replace lists. Lookup returns the
    ''' first match, so a list added later for a type that already exists is never returned.
    ''' </summary>
    Public enums As List(Of QBEnum)

    ''' <summary>
    ''' Scans the lists in the order they were added and returns the first whose type matches. When
    ''' no list has that type the result is Nothing, so callers must check before use. If enums has
    ''' been set to Nothing, the loop throws NullReferenceException. Each call walks up to the 45
    ''' lists built below.
    ''' </summary>
    Public Function GetQBEnumByEnumType(enumType As EnumType) As QBEnum
        ' The loop walks enums front to back with For Each, so no list may be added or removed
        ' while a lookup runs; changing a List during enumeration makes its enumerator throw
        ' InvalidOperationException. A call for LogStatusCode checks qbDateMacro first and matches
        ' on the second list, while a call for DateTruncate, added last, makes all 45 comparisons.
        For Each enumList As QBEnum In enums
            ' Equality on enumType is the only test, so the codes and texts inside a list play no
            ' part in choosing it. Returning inside the loop ends the scan, and lists after the
            ' match are not visited.
            If enumList.enumType = enumType Then Return enumList
        Next
        ' This is reached when the scan ends with no match. That includes an empty enums, for
        ' example after outside code clears it, since the lookup does not rebuild the lists.
        Return Nothing
    End Function

    ''' <summary>
    ''' Each list gets its type first, then its values, and is then added. Every EnumType is added
    ''' exactly once, so the first match found by the lookup is the only one. Codes are set one by
    ''' one and are not always contiguous or in order.
    ''' </summary>
    Public Sub New()
        ' The field has no initializer, so this assignment must come before the first Add below.
        ' Without it enums is Nothing and the first enums.Add throws NullReferenceException. Each
        ' new QBEnumerations builds its own list of 45 entries here.
        enums = New List(Of QBEnum)

        ' One variable serves all 45 blocks. Each block repeats the same steps in order: assign
        ' New QBEnum, set enumType, make the SetEnumValue calls inside With, then call enums.Add.
        Dim _enum As QBEnum
        _enum = New QBEnum
        ' The 35 entries cover every code from 0 to 34 once, but they are listed by label, not by
        ' code. For example, Last Calendar Quarter is 20 and Last Fiscal Quarter is 22. Each code
        ' is given explicitly, so moving or adding a line does not renumber the others.
        _enum.enumType = EnumType.qbDateMacro
        ' In each With block below, the calls pass a code, then display text, then an internal
        ' name. Here the display text is the internal name with spaces between its words, as with
        ' Last Calendar Quarter and LastCalendarQuarter.
        With _enum
            .SetEnumValue(0, "Custom", "Custom")
            .SetEnumValue(1, "All", "All")
            ' Each period that has a To Date form takes two adjacent codes, with the To Date form
            ' one higher. For example, Last Calendar Quarter is 20 and its To Date form 21, Last
            ' Month 18 and 19, and This Week 3 and 4. Every Last and This pair in this list
            ' follows that rule.
            .SetEnumValue(20, "Last Calendar Quarter", "LastCalendarQuarter")
            .SetEnumValue(21, "Last Calendar Quarter To Date", "LastCalendarQuarterToDate")
            .SetEnumValue(24, "Last Calendar Year", "LastCalendarYear")
            .SetEnumValue(25, "Last Calendar Year To Date", "LastCalendarYearToDate")
            .SetEnumValue(22, "Last Fiscal Quarter", "LastFiscalQuarter")
            .SetEnumValue(23, "Last Fiscal Quarter To Date", "LastFiscalQuarterToDate")
            .SetEnumValue(26, "Last Fiscal Year", "LastFiscalYear")
            .SetEnumValue(27, "Last Fiscal Year To Date", "LastFiscalYearToDate")
            .SetEnumValue(18, "Last Month", "LastMonth")
            .SetEnumValue(19, "Last Month To Date", "LastMonthToDate")
            .SetEnumValue(16, "Last Week", "LastWeek")
            .SetEnumValue(17, "Last Week To Date", "LastWeekToDate")
            ' The Next periods take codes 28 to 34, and none of them has a To Date form. Next Week
            ' is 28, Next Four Weeks 29, Next Month 30, Next Calendar Quarter 31 and Next Fiscal
            ' Year 34, so any code of 28 or above picks a future period in this list.
            .SetEnumValue(31, "Next Calendar Quarter", "NextCalendarQuarter")
            .SetEnumValue(32, "Next Calendar Year", "NextCalendarYear")
            .SetEnumValue(33, "Next Fiscal Quarter", "NextFiscalQuarter")
            .SetEnumValue(34, "Next Fiscal Year", "NextFiscalYear")
            .SetEnumValue(29, "Next Four Weeks", "NextFourWeeks")
            .SetEnumValue(30, "Next Month", "NextMonth")
            .SetEnumValue(28, "Next Week", "NextWeek")
            .SetEnumValue(7, "This Calendar Quarter", "ThisCalendarQuarter")
            .SetEnumValue(8, "This Calendar Quarter To Date", "ThisCalendarQuarterToDate")
            .SetEnumValue(11, "This Calendar Year", "ThisCalendarYear")
            .SetEnumValue(12, "This Calendar Year To Date", "ThisCalendarYearToDate")
            .SetEnumValue(9, "This Fiscal Quarter", "ThisFiscalQuarter")
            .SetEnumValue(10, "This Fiscal Quarter To Date", "ThisFiscalQuarterToDate")
            .SetEnumValue(13, "This Fiscal Year", "ThisFiscalYear")
            .SetEnumValue(14, "This Fiscal Year To Date", "ThisFiscalYearToDate")
            .SetEnumValue(5, "This Month", "ThisMonth")
            .SetEnumValue(6, "This Month To Date", "ThisMonthToDate")
            .SetEnumValue(3, "This Week", "ThisWeek")
            .SetEnumValue(4, "This Week To Date", "ThisWeekToDate")
            ' Today (2) and Yesterday (15) stand alone without To Date forms. Yesterday's 15 falls
            ' between This Fiscal Year To Date (14) and Last Week (16).
            .SetEnumValue(2, "Today", "Today")
            .SetEnumValue(15, "Yesterday", "Yesterday")
        End With
        ' The Add comes after the With block, so the list enters enums with all its values already
        ' set. Every block below keeps the same order.
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes rise with severity, from Info at 0 to Error at 2.
        _enum.enumType = EnumType.LogStatusCode
        With _enum
            ' Because severity follows the codes, a filter such as code >= 1 keeps Warning and
            ' Error and drops Info. In each entry the label and the internal name are the same
            ' word.
            .SetEnumValue(0, "Info", "Info")
            .SetEnumValue(1, "Warning", "Warning")
            .SetEnumValue(2, "Error", "Error")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' CRDatabaseType below repeats these five codes and adds Excel as 5, so a code from this
        ' list reads the same in both. These entries carry no internal name, so only the code and
        ' label tell them apart.
        _enum.enumType = EnumType.DatabaseType
        With _enum
            ' The labels MySql Server (1) and Sql Server (2) end in the same words. A contains
            ' test for Sql Server would match both codes, while an exact label comparison tells
            ' them apart.
            .SetEnumValue(0, "Access", "")
            .SetEnumValue(1, "MySql Server", "")
            .SetEnumValue(2, "Sql Server", "")
            .SetEnumValue(3, "Oracle", "")
            .SetEnumValue(4, "Azure", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes 0 to 4 match DatabaseType one for one. Only this list has Excel (5).
        _enum.enumType = EnumType.CRDatabaseType
        With _enum
            .SetEnumValue(0, "Access", "")
            .SetEnumValue(1, "MySql Server", "")
            .SetEnumValue(2, "Sql Server", "")
            .SetEnumValue(3, "Oracle", "")
            .SetEnumValue(4, "Azure", "")
            ' Code 5 has no entry in DatabaseType, so a code 5 stored from this list and looked up
            ' there finds nothing.
            .SetEnumValue(5, "Excel", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.TaskOperation
        ' No entry has code 0; codes start at 1. Populate, Refresh and Update are 1 to 3, and
        ' Update and Refresh is 4.
        With _enum
            ' The codes are not bit flags. Update and Refresh is 4, not Update (3) plus Refresh
            ' (2), and 2 + 3 = 5 is QuickBooks Report, so each operation must be read as a whole
            ' code.
            .SetEnumValue(1, "Populate from QuickBooks", "")
            .SetEnumValue(2, "Refresh from QuickBooks", "")
            .SetEnumValue(3, "Update to QuickBooks", "")
            .SetEnumValue(4, "Update and Refresh", "")
            .SetEnumValue(5, "QuickBooks Report", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Code 0 marks a task with no schedule. Codes 1 to 3 give the unit of the repeat interval.
        _enum.enumType = EnumType.RunTaskEvery
        With _enum
            ' Code 0 is the one entry that is not a time unit, so a test of code > 0 separates
            ' scheduled tasks from unscheduled ones in this list.
            .SetEnumValue(0, "Task not schedule", "")
            .SetEnumValue(1, "Minutes", "")
            .SetEnumValue(2, "Hours", "")
            .SetEnumValue(3, "Daily", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Only codes 1 and 2 exist, listed as 2 then 1. Code 0 is not defined.
        _enum.enumType = EnumType.BeginTheTask
        With _enum
            ' The higher code is set first: At startup then on schedule (2) comes before On
            ' schedule (1), so the call order does not follow the codes.
            .SetEnumValue(2, "At startup then on schedule", "")
            .SetEnumValue(1, "On schedule", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes run from 1 for Sunday to 7 for Saturday, which is one above the .NET DayOfWeek
        ' value, where Sunday is 0. Converting needs a shift by one. For example, DayOfWeek.Monday
        ' (1) maps to code 2, and code 7 maps back to DayOfWeek.Saturday (6).
        _enum.enumType = EnumType.DaysOfTheWeek
        With _enum
            .SetEnumValue(1, "Sunday", "")
            .SetEnumValue(2, "Monday", "")
            .SetEnumValue(3, "Tuesday", "")
            .SetEnumValue(4, "Wednesday", "")
            .SetEnumValue(5, "Thursday", "")
            .SetEnumValue(6, "Friday", "")
            ' Without the shift, a DayOfWeek value used directly as a code is off by one. Sunday
            ' (0) would find no entry and Saturday (6) would read as Friday. All seven entries
            ' pass an empty internal name.
            .SetEnumValue(7, "Saturday", "")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Code 28 is not used, and Class (13) is listed after Customer (14). The 81 entries cover
        ' 1 to 82, and every label equals its internal name. None is 80 here, not 0.
        _enum.enumType = EnumType.qbTableName
        With _enum
            .SetEnumValue(1, "Account", "Account")
            .SetEnumValue(2, "SalesTaxCode", "SalesTaxCode")
            .SetEnumValue(3, "ItemService", "ItemService")
            .SetEnumValue(4, "ItemInventory", "ItemInventory")
            .SetEnumValue(5, "ItemNonInventory", "ItemNonInventory")
            .SetEnumValue(6, "ItemOtherCharge", "ItemOtherCharge")
            .SetEnumValue(7, "ItemSubtotal", "ItemSubtotal")
            .SetEnumValue(8, "ItemGroup", "ItemGroup")
            .SetEnumValue(9, "ItemDiscount", "ItemDiscount")
            .SetEnumValue(10, "ItemPayment", "ItemPayment")
            .SetEnumValue(11, "ItemSalesTax", "ItemSalesTax")
            .SetEnumValue(12, "ItemSalesTaxGroup", "ItemSalesTaxGroup")
            ' Several names contain others, so prefix or contains matching returns more than one
            ' table. Customer (14) is also the start of CustomerType (16) and CustomerMessage
            ' (30), so whole names must be compared when turning text into a code.
            .SetEnumValue(14, "Customer", "Customer")
            .SetEnumValue(13, "Class", "Class")
            .SetEnumValue(15, "PaymentMethod", "PaymentMethod")
            .SetEnumValue(16, "CustomerType", "CustomerType")
            .SetEnumValue(17, "JobType", "JobType")
            .SetEnumValue(18, "VendorType", "VendorType")
            .SetEnumValue(19, "ShipMethod", "ShipMethod")
            .SetEnumValue(20, "Vendor", "Vendor")
            .SetEnumValue(21, "OtherName", "OtherName")
            .SetEnumValue(22, "JournalEntry", "JournalEntry")
            .SetEnumValue(23, "Bill", "Bill")
            .SetEnumValue(24, "StandardTerms", "StandardTerms")
            .SetEnumValue(25, "DateDrivenTerms", "DateDrivenTerms")
            .SetEnumValue(26, "Employee", "Employee")
            .SetEnumValue(27, "Check", "Check")
            .SetEnumValue(29, "PurchaseOrder", "PurchaseOrder")
            .SetEnumValue(30, "CustomerMessage", "CustomerMessage")
            .SetEnumValue(31, "ToDo", "ToDo")
            .SetEnumValue(32, "VendorCredit", "VendorCredit")
            .SetEnumValue(33, "CreditCardCharge", "CreditCardCharge")
            .SetEnumValue(34, "CreditCardCredit", "CreditCardCredit")
            .SetEnumValue(35, "TimeTracking", "TimeTracking")
            .SetEnumValue(36, "Invoice", "Invoice")
            .SetEnumValue(37, "PayrollItemWage", "PayrollItemWage")
            .SetEnumValue(38, "SalesReceipt", "SalesReceipt")
            .SetEnumValue(39, "CreditMemo", "CreditMemo")
            .SetEnumValue(40, "Estimate", "Estimate")
            .SetEnumValue(41, "ReceivePayment", "ReceivePayment")
            .SetEnumValue(42, "BillPayment", "BillPayment")
            .SetEnumValue(43, "Deposit", "Deposit")
            ' Grouped names and specific ones are separate entries with separate codes. Item is 44
            ' while ItemService is 3 and ItemInventory 4, and Terms is 46 while StandardTerms is
            ' 24 and DateDrivenTerms 25, so code 44 names only the Item entry.
            .SetEnumValue(44, "Item", "Item")
            .SetEnumValue(45, "Entity", "Entity")
            .SetEnumValue(46, "Terms", "Terms")
            .SetEnumValue(47, "Charge", "Charge")
            ' Three names end in Assembly, each with its own code: ItemAssembly 48, BuildAssembly
            ' 61 and ItemInventoryAssembly 77. A match on the word Assembly alone would hit all
            ' three.
            .SetEnumValue(48, "ItemAssembly", "ItemAssembly")
            .SetEnumValue(49, "InventoryAdjustment", "InventoryAdjustment")
            .SetEnumValue(50, "ReceivePaymentToDeposit", "ReceivePaymentToDeposit")
            .SetEnumValue(51, "SalesTaxPaymentChecks", "SalesTaxPaymentChecks")
            .SetEnumValue(52, "SalesOrder", "SalesOrder")
            .SetEnumValue(53, "PayrollItemNonWage", "PayrollItemNonWage")
            .SetEnumValue(54, "ItemFixedAsset", "ItemFixedAsset")
            .SetEnumValue(55, "ItemReceipt", "ItemReceipt")
            .SetEnumValue(56, "Template", "Template")
            .SetEnumValue(57, "PriceLevel", "PriceLevel")
            .SetEnumValue(58, "BillPaymentCheck", "BillPaymentCheck")
            .SetEnumValue(59, "BillPaymentCreditCard", "BillPaymentCreditCard")
            .SetEnumValue(60, "ARRefundCreditCard", "ARRefundCreditCard")
            .SetEnumValue(61, "BuildAssembly", "BuildAssembly")
            .SetEnumValue(62, "Vehicle", "Vehicle")
            .SetEnumValue(63, "VehicleMileage", "VehicleMileage")
            .SetEnumValue(64, "CustomFieldDefinitions", "CustomFieldDefinitions")
            .SetEnumValue(65, "Currency", "Currency")
            .SetEnumValue(66, "UnitOfMeasure", "UnitOfMeasure")
            .SetEnumValue(67, "Company", "Company")
            .SetEnumValue(68, "BillingRate", "BillingRate")
            .SetEnumValue(69, "Transaction", "Transaction")
            .SetEnumValue(70, "InventorySite", "InventorySite")
            .SetEnumValue(71, "ItemSites", "ItemSites")
            .SetEnumValue(72, "TransferInventory", "TransferInventory")
            .SetEnumValue(73, "Transfer", "Transfer")
            .SetEnumValue(74, "Lead", "Lead")
            .SetEnumValue(75, "BarCode", "BarCode")
            .SetEnumValue(76, "SharedTables", "SharedTables")
            .SetEnumValue(77, "ItemInventoryAssembly", "ItemInventoryAssembly")
            .SetEnumValue(78, "Preferences", "Preferences")
            .SetEnumValue(79, "Host", "Host")
            .SetEnumValue(80, "None", "None")
            .SetEnumValue(81, "ListMerge", "ListMerge")
            .SetEnumValue(82, "WorkersCompCode", "WorkersCompCode")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportType
        With _enum
            ' Codes 1 to 11 follow list order, with no 0 and no None. Custom is 11 here but 0 in
            ' qbDateMacro and 12 in qbReportByGroup, so the word alone does not fix a code.
            .SetEnumValue(1, "Aging Report", "AgingReport")
            .SetEnumValue(2, "Budget Summary Report", "BudgetSummaryReport")
            .SetEnumValue(3, "Custom Detail Report", "CustomDetailReport")
            .SetEnumValue(4, "Custom Summary Report", "CustomSummaryReport")
            .SetEnumValue(5, "General Detail Report", "GeneralDetailReport")
            .SetEnumValue(6, "General Summary Report", "GeneralSummaryReport")
            .SetEnumValue(7, "Job Report", "JobReport")
            .SetEnumValue(8, "Payroll Detail Report", "PayrollDetailReport")
            .SetEnumValue(9, "Payroll Summary Report", "PayrollSummaryReport")
            .SetEnumValue(10, "Time Report", "TimeReport")
            .SetEnumValue(11, "Custom", "Custom")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' The 38 entries cover 0 to 37 in list order, with None at 0 and All at 1.
        _enum.enumType = EnumType.qbAccountTypeFilter
        With _enum
            .SetEnumValue(0, "None", "None")
            .SetEnumValue(1, "All", "All")
            .SetEnumValue(2, "Accounts Payable", "AccountsPayable")
            .SetEnumValue(3, "Accounts Receivable", "AccountsReceivable")
            .SetEnumValue(4, "Allowed For 1099", "AllowedFor1099")
            .SetEnumValue(5, "AP And Sales Tax", "APAndSalesTax")
            .SetEnumValue(6, "AP Or Credit Card", "APOrCreditCard")
            ' The combined filters carry their own codes and are neither sums nor bitwise ORs of
            ' single ones. Bank is 10 and Accounts Receivable 3, yet AR And AP is 7 and Bank And
            ' AR And AP And UF is 11.
            .SetEnumValue(7, "AR And AP", "ARAndAP")
            .SetEnumValue(8, "Asset", "Asset")
            .SetEnumValue(9, "Balance Sheet", "BalanceSheet")
            .SetEnumValue(10, "Bank", "Bank")
            .SetEnumValue(11, "Bank And AR And AP And UF", "BankAndARAndAPAndUF")
            .SetEnumValue(12, "Bank And UF", "BankAndUF")
            ' Cost Of Sales is 13 here, while qbAccountType has no entry with this label and uses
            ' Cost Of Goods Sold at 4. Matching account types by label across the two lists finds
            ' no pair for this one.
            .SetEnumValue(13, "Cost Of Sales", "CostOfSales")
            .SetEnumValue(14, "Credit Card", "CreditCard")
            .SetEnumValue(15, "Current Asset", "CurrentAsset")
            .SetEnumValue(16, "Current Asset And Expense", "CurrentAssetAndExpense")
            .SetEnumValue(17, "Current Liability", "CurrentLiability")
            .SetEnumValue(18, "Equity", "Equity")
            .SetEnumValue(19, "Equity And Income And Expense", "EquityAndIncomeAndExpense")
            .SetEnumValue(20, "Expense And Other Expense", "ExpenseAndOtherExpense")
            .SetEnumValue(21, "Fixed Asset", "FixedAsset")
            .SetEnumValue(22, "Income And Expense", "IncomeAndExpense")
            .SetEnumValue(23, "Income And Other Income", "IncomeAndOtherIncome")
            .SetEnumValue(24, "Liability", "Liability")
            .SetEnumValue(25, "Liability And Equity", "LiabilityAndEquity")
            .SetEnumValue(26, "Long Term Liability", "LongTermLiability")
            .SetEnumValue(27, "Non Posting", "NonPosting")
            .SetEnumValue(28, "Ordinary Expense", "OrdinaryExpense")
            .SetEnumValue(29, "Ordinary Income", "OrdinaryIncome")
            .SetEnumValue(30, "Ordinary Income And COGS", "OrdinaryIncomeAndCOGS")
            .SetEnumValue(31, "Ordinary Income And Expense", "OrdinaryIncomeAndExpense")
            .SetEnumValue(32, "Other Asset", "OtherAsset")
            .SetEnumValue(33, "Other Current Asset", "OtherCurrentAsset")
            .SetEnumValue(34, "Other Current Liability", "OtherCurrentLiability")
            .SetEnumValue(35, "Other Expense", "OtherExpense")
            .SetEnumValue(36, "Other Income", "OtherIncome")
            .SetEnumValue(37, "Other Income Or Expense", "OtherIncomeOrExpense")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Unlike most filters here, None is 1, not 0. A zero or default code does not mean None in
        ' this list, and no entry has code 0.
        _enum.enumType = EnumType.qbItemTypeFilter
        With _enum
            .SetEnumValue(1, "None", "None")
            ' This list has no plain All entry, and its broadest choice is All Except Fixed Asset
            ' at 2. A text lookup for All finds nothing here, though All is 1 in
            ' qbAccountTypeFilter.
            .SetEnumValue(2, "All Except Fixed Asset", "AllExceptFixedAsset")
            .SetEnumValue(3, "Assembly", "Assembly")
            .SetEnumValue(4, "Discount", "Discount")
            .SetEnumValue(5, "FixedAsset", "FixedAsset")
            .SetEnumValue(6, "Inventory", "Inventory")
            .SetEnumValue(7, "Inventory And Assembly", "InventoryAndAssembly")
            .SetEnumValue(8, "Non Inventory", "NonInventory")
            .SetEnumValue(9, "Other Charge", "OtherCharge")
            .SetEnumValue(10, "Payment", "Payment")
            .SetEnumValue(11, "Sales", "Sales")
            .SetEnumValue(12, "Sales Tax", "SalesTax")
            .SetEnumValue(13, "Sales Tax Group", "SalesTaxGroup")
            .SetEnumValue(14, "Service", "Service")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes here differ from qbDateMacro for the same period. Last Month is 14 here but 18
        ' there, and Last Week is 12 here but 16 there. A stored code must be read back against
        ' the list it came from. The 26 entries cover 0 to 25 with no gap. Run Passed Days (25)
        ' has no counterpart in qbDateMacro.
        _enum.enumType = EnumType.qbReportDateMacro
        With _enum
            .SetEnumValue(0, "Custom", "Custom")
            .SetEnumValue(1, "All", "All")
            ' The To Date pairing of qbDateMacro holds here too, with the To Date form one above
            ' its period: This Month is 5 and 6, Last Quarter 16 and 17, and Last Year 18 and 19.
            ' The Next periods, 20 to 24, have no To Date form.
            .SetEnumValue(14, "Last Month", "LastMonth")
            .SetEnumValue(15, "Last Month To Date", "LastMonthToDate")
            ' Quarter and Year have no Calendar or Fiscal split in this list. Last Quarter (16)
            ' stands where qbDateMacro has both Last Calendar Quarter (20) and Last Fiscal Quarter
            ' (22), so a code from there has no single match here by name.
            .SetEnumValue(16, "Last Quarter", "LastQuarter")
            .SetEnumValue(17, "Last Quarter To Date", "LastQuarterToDate")
            .SetEnumValue(12, "Last Week", "LastWeek")
            .SetEnumValue(13, "Last Week To Date", "LastWeekToDate")
            .SetEnumValue(18, "Last Year", "LastYear")
            .SetEnumValue(19, "Last Year To Date", "LastYearToDate")
            .SetEnumValue(21, "Next Four Weeks", "NextFourWeeks")
            .SetEnumValue(22, "Next Month", "NextMonth")
            .SetEnumValue(23, "Next Quarter", "NextQuarter")
            .SetEnumValue(20, "Next Week", "NextWeek")
            .SetEnumValue(24, "Next Year", "NextYear")
            .SetEnumValue(5, "This Month", "ThisMonth")
            .SetEnumValue(6, "This Month To Date", "ThisMonthToDate")
            .SetEnumValue(7, "This Quarter", "ThisQuarter")
            .SetEnumValue(8, "This Quarter To Date", "ThisQuarterToDate")
            .SetEnumValue(3, "This Week", "ThisWeek")
            .SetEnumValue(4, "This Week To Date", "ThisWeekToDate")
            .SetEnumValue(9, "This Year", "ThisYear")
            .SetEnumValue(10, "This Year To Date", "ThisYearToDate")
            .SetEnumValue(2, "Today", "Today")
            .SetEnumValue(11, "Yesterday", "Yesterday")
            .SetEnumValue(25, "Run Passed Days", "RunPassedDays")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Code 1 is not defined. The entries jump from None (0) to Customer (2), and the four
        ' entity kinds take 2 to 5.
        _enum.enumType = EnumType.qbEntityTypeFilter
        With _enum
            .SetEnumValue(0, "None", "None")
            ' The four kinds at 2 to 5 follow the alphabetical order of their labels.
            .SetEnumValue(2, "Customer", "Customer")
            .SetEnumValue(3, "Employee", "Employee")
            .SetEnumValue(4, "Other Name", "OtherName")
            .SetEnumValue(5, "Vendor", "Vendor")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Names here do not always match qbTableName. This list has SalesTaxPaymentCheck where the
        ' table list has SalesTaxPaymentChecks. Paycheck, LiabilityAdjustment,
        ' PayrollLiabilityCheck and YTDAdjustment have no table entry at all. Codes differ too:
        ' Bill is 3 here and 23 there.
        _enum.enumType = EnumType.qbTxnTypeFilter
        With _enum
            ' After All at 1, the labels run alphabetically and codes 2 to 28 follow them with no
            ' gap. A new type placed in its alphabetical slot must not push the later codes up, or
            ' stored codes would then read as other types.
            .SetEnumValue(1, "All", "All")
            .SetEnumValue(2, "AR Refund Credit Card", "ARRefundCreditCard")
            .SetEnumValue(3, "Bill", "Bill")
            .SetEnumValue(4, "Bill Payment Check", "BillPaymentCheck")
            .SetEnumValue(5, "Bill Payment Credit Card", "BillPaymentCreditCard")
            .SetEnumValue(6, "Build Assembly", "BuildAssembly")
            .SetEnumValue(7, "Charge", "Charge")
            ' Check is 8 here and 27 in qbTableName, and Invoice is 15 here and 36 there. The same
            ' internal name carries a different code in each list.
            .SetEnumValue(8, "Check", "Check")
            .SetEnumValue(9, "Credit Card Charge", "CreditCardCharge")
            .SetEnumValue(10, "Credit Card Credit", "CreditCardCredit")
            .SetEnumValue(11, "Credit Memo", "CreditMemo")
            .SetEnumValue(12, "Deposit", "Deposit")
            .SetEnumValue(13, "Estimate", "Estimate")
            .SetEnumValue(14, "Inventory Adjustment", "InventoryAdjustment")
            .SetEnumValue(15, "Invoice", "Invoice")
            .SetEnumValue(16, "Item Receipt", "ItemReceipt")
            .SetEnumValue(17, "Journal Entry", "JournalEntry")
            .SetEnumValue(18, "Liability Adjustment", "LiabilityAdjustment")
            .SetEnumValue(19, "Paycheck", "Paycheck")
            .SetEnumValue(20, "Payroll Liability Check", "PayrollLiabilityCheck")
            .SetEnumValue(21, "Purchase Order", "PurchaseOrder")
            .SetEnumValue(22, "Receive Payment", "ReceivePayment")
            .SetEnumValue(23, "Sales Order", "SalesOrder")
            .SetEnumValue(24, "Sales Receipt", "SalesReceipt")
            .SetEnumValue(25, "Sales Tax Payment Check", "SalesTaxPaymentCheck")
            .SetEnumValue(26, "Transfer", "Transfer")
            .SetEnumValue(27, "Vendor Credit", "VendorCredit")
            .SetEnumValue(28, "YTD Adjustment", "YTDAdjustment")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportDetailLevelFilter
        With _enum
            ' The codes are 1 to 3, with no None and no 0, so a zero code names no detail level
            ' here.
            .SetEnumValue(1, "All", "All")
            .SetEnumValue(2, "All Except Summary", "AllExceptSummary")
            .SetEnumValue(3, "Summary Only", "SummaryOnly")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportPostingStatusFilter
        With _enum
            ' NonPosting is an internal name in three lists with three codes: 2 here, 27 in
            ' qbAccountTypeFilter and 11 in qbAccountType. Either is 1 here and also 1 in
            ' qbTransactionPaidStatus.
            .SetEnumValue(0, "None", "None")
            .SetEnumValue(1, "Either", "Either")
            .SetEnumValue(2, "Non Posting", "NonPosting")
            .SetEnumValue(3, "Posting", "Posting")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes 1 to 93 are all used, but the order in this block is not code order. 45 comes
        ' before 44, 56 comes before 54 and 55, and Job Profitability Summary (93) sits between 80
        ' and 81.
        _enum.enumType = EnumType.qbReportName
        With _enum
            ' By label, codes 1 to 4 are the AP and AR aging reports and 6 to 10 the budget
            ' reports, with Collections Report at 5 between them.
            .SetEnumValue(1, "AP Aging Detail", "APAgingDetail")
            .SetEnumValue(2, "AP Aging Summary", "APAgingSummary")
            .SetEnumValue(3, "AR Aging Detail", "ARAgingDetail")
            .SetEnumValue(4, "AR Aging Summary", "ARAgingSummary")
            .SetEnumValue(5, "Collections Report", "CollectionsReport")
            .SetEnumValue(6, "Balance Sheet Budget Overview", "BalanceSheetBudgetOverview")
            .SetEnumValue(7, "Balance Sheet Budget Vs Actual", "BalanceSheetBudgetVsActual")
            .SetEnumValue(8, "Profit And Loss Budget Overview", "ProfitAndLossBudgetOverview")
            .SetEnumValue(9, "Profit And Loss Budget Performance", "ProfitAndLossBudgetPerformance")
            .SetEnumValue(10, "Profit And Loss Budget Vs Actual", "ProfitAndLossBudgetVsActual")
            .SetEnumValue(11, "Custom Txn Detail", "CustomTxnDetail")
            .SetEnumValue(12, "Custom Summary", "CustomSummary")
            ' 1099Detail is the only internal name in this list that begins with a digit. A Visual
            ' Basic identifier cannot start with a digit, so this name cannot serve as a member
            ' name as written.
            .SetEnumValue(13, "1099 Detail", "1099Detail")
            .SetEnumValue(14, "Audit Trail", "AuditTrail")
            .SetEnumValue(15, "Balance Sheet Detail", "BalanceSheetDetail")
            .SetEnumValue(16, "Check Detail", "CheckDetail")
            .SetEnumValue(17, "Customer Balance Detail", "CustomerBalanceDetail")
            .SetEnumValue(18, "Deposit Detail", "DepositDetail")
            .SetEnumValue(19, "Estimates By Job", "EstimatesByJob")
            .SetEnumValue(20, "Expense By Vendor Detail", "ExpenseByVendorDetail")
            .SetEnumValue(21, "General Ledger", "GeneralLedger")
            .SetEnumValue(22, "Income By Customer Detail", "IncomeByCustomerDetail")
            .SetEnumValue(23, "Income Tax Detail", "IncomeTaxDetail")
            .SetEnumValue(24, "Inventory Valuation Detail", "InventoryValuationDetail")
            .SetEnumValue(25, "Job Progress Invoices Vs Estimates", "JobProgressInvoicesVsEstimates")
            .SetEnumValue(26, "Journal", "Journal")
            .SetEnumValue(27, "Missing Checks", "MissingChecks")
            .SetEnumValue(28, "Open Invoices", "OpenInvoices")
            .SetEnumValue(29, "Open POs", "OpenPOs")
            .SetEnumValue(30, "Open POs By Job", "OpenPOsByJob")
            .SetEnumValue(31, "Open Sales Order By Customer", "OpenSalesOrderByCustomer")
            .SetEnumValue(32, "Open Sales Order By Item", "OpenSalesOrderByItem")
            .SetEnumValue(33, "Pending Sales", "PendingSales")
            .SetEnumValue(34, "Profit And Loss Detail", "ProfitAndLossDetail")
            .SetEnumValue(35, "Purchase By Item Detail", "PurchaseByItemDetail")
            .SetEnumValue(36, "Purchase By Vendor Detail", "PurchaseByVendorDetail")
            .SetEnumValue(37, "Sales By Customer Detail", "SalesByCustomerDetail")
            .SetEnumValue(38, "Sales By Item Detail", "SalesByItemDetail")
            .SetEnumValue(39, "Sales By Rep Detail", "SalesByRepDetail")
            .SetEnumValue(40, "Txn Detail By Account", "TxnDetailByAccount")
            .SetEnumValue(41, "Txn List By Customer", "TxnListByCustomer")
            .SetEnumValue(42, "Txn List By Date", "TxnListByDate")
            .SetEnumValue(43, "Txn List By Vendor", "TxnListByVendor")
            ' The lines from 13 to 46 are in label order, but Unbilled Costs By Job takes 45 and
            ' Unpaid Bills Detail 44, the reverse of their labels. A new report therefore cannot
            ' take its code from its alphabetical slot.
            .SetEnumValue(45, "Unbilled Costs By Job", "UnbilledCostsByJob")
            .SetEnumValue(44, "Unpaid Bills Detail", "UnpaidBillsDetail")
            .SetEnumValue(46, "Vendor Balance Detail", "VendorBalanceDetail")
            .SetEnumValue(47, "Balance Sheet By Class", "BalanceSheetByClass")
            .SetEnumValue(48, "Balance Sheet Prev Year Comp", "BalanceSheetPrevYearComp")
            .SetEnumValue(49, "Balance Sheet Standard", "BalanceSheetStandard")
            .SetEnumValue(50, "Balance Sheet Summary", "BalanceSheetSummary")
            .SetEnumValue(51, "Customer Balance Summary", "CustomerBalanceSummary")
            .SetEnumValue(52, "Expense By Vendor Summary", "ExpenseByVendorSummary")
            .SetEnumValue(53, "Income By Customer Summary", "IncomeByCustomerSummary")
            ' Income Tax Summary takes 56 and is set before the two Inventory Stock Status reports
            ' at 54 and 55. Label order is kept here over code order.
            .SetEnumValue(56, "Income Tax Summary", "IncomeTaxSummary")
            .SetEnumValue(54, "Inventory Stock Status By Item", "InventoryStockStatusByItem")
            .SetEnumValue(55, "Inventory Stock Status By Vendor", "InventoryStockStatusByVendor")
            .SetEnumValue(57, "Inventory Valuation Summary", "InventoryValuationSummary")
            .SetEnumValue(58, "Inventory Valuation Summary By Site", "InventoryValuationSummaryBySite")
            .SetEnumValue(59, "Lot Number In Stock By Site", "LotNumberInStockBySite")
            .SetEnumValue(60, "Physical Inventory Works heet", "PhysicalInventoryWorksheet")
            .SetEnumValue(61, "Profit And Loss By Class", "ProfitAndLossByClass")
            .SetEnumValue(62, "Profit And Loss By Job", "ProfitAndLossByJob")
            .SetEnumValue(63, "Profit And Loss Prev Year Comp", "ProfitAndLossPrevYearComp")
            .SetEnumValue(64, "Profit And Loss Standard", "ProfitAndLossStandard")
            .SetEnumValue(65, "Profit And Loss YTD Comp", "ProfitAndLossYTDComp")
            .SetEnumValue(66, "Purchase By Item Summary", "PurchaseByItemSummary")
            .SetEnumValue(67, "Purchase By Vendor Summary", "PurchaseByVendorSummary")
            .SetEnumValue(68, "Sales By Customer Summary", "SalesByCustomerSummary")
            .SetEnumValue(69, "Sales By Item Summary", "SalesByItemSummary")
            .SetEnumValue(70, "Sales By Rep Summary", "SalesByRepSummary")
            .SetEnumValue(71, "Sales Tax Liability", "SalesTaxLiability")
            .SetEnumValue(72, "Sales Tax Revenue Summary", "SalesTaxRevenueSummary")
            .SetEnumValue(73, "Serial Number In Stock By Site", "SerialNumberInStockBySite")
            .SetEnumValue(74, "Trial Balance", "TrialBalance")
            .SetEnumValue(75, "Vendor Balance Summary", "VendorBalanceSummary")
            .SetEnumValue(76, "Item Estimates Vs Actuals", "ItemEstimatesVsActuals")
            .SetEnumValue(77, "Item Profitability", "ItemProfitability")
            .SetEnumValue(78, "Job Estimates Vs Actuals Detail", "JobEstimatesVsActualsDetail")
            .SetEnumValue(79, "Job Estimates Vs Actuals Summary", "JobEstimatesVsActualsSummary")
            .SetEnumValue(80, "Job Profitability Detail", "JobProfitabilityDetail")
            ' Job Profitability Summary holds 93, above the payroll and time reports at 81 to 92.
            ' With every code from 1 to 93 in use, the next free code in this list is 94.
            .SetEnumValue(93, "Job Profitability Summary", "JobProfitabilitySummary")
            ' By label, codes 81 to 88 are the payroll and employee reports and 89 to 92 the time
            ' reports, set in code order.
            .SetEnumValue(81, "Employee State Taxes Detail", "EmployeeStateTaxesDetail")
            .SetEnumValue(82, "Payroll Item Detail", "PayrollItemDetail")
            .SetEnumValue(83, "Payroll Review Detail", "PayrollReviewDetail")
            .SetEnumValue(84, "Payroll Transaction Detail", "PayrollTransactionDetail")
            .SetEnumValue(85, "Payroll Transactions By Payee", "PayrollTransactionsByPayee")
            .SetEnumValue(86, "Employee Earnings Summary", "EmployeeEarningsSummary")
            .SetEnumValue(87, "Payroll Liability Balances", "PayrollLiabilityBalances")
            .SetEnumValue(88, "Payroll Summary", "PayrollSummary")
            .SetEnumValue(89, "Time By Item", "TimeByItem")
            .SetEnumValue(90, "Time By Job Detail", "TimeByJobDetail")
            .SetEnumValue(91, "Time By Job Summary", "TimeByJobSummary")
            .SetEnumValue(92, "Time By Name", "TimeByName")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' None is 0 but listed last, after All (1) and InUse (2). The same layout recurs in
        ' several lists below.
        _enum.enumType = EnumType.qbIncludeAccounts
        With _enum
            .SetEnumValue(1, "All", "All")
            .SetEnumValue(2, "InUse", "InUse")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportAsOf
        With _enum
            ' Today is 2 here, the same code Today has in qbDateMacro and qbReportDateMacro.
            ' Report End Date at 1 has no counterpart there, since code 1 in both date macro lists
            ' is All.
            .SetEnumValue(1, "Report End Date", "ReportEndDate")
            .SetEnumValue(2, "Today", "Today")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbBudgetCriterion
        ' Two labels end in a space, "Accounts And Customers " and "None ". An exact match on the
        ' label text "None" therefore does not find code 0. The internal names have no trailing
        ' space, so matching by name or code avoids this.
        With _enum
            .SetEnumValue(1, "Accounts", "Accounts")
            .SetEnumValue(2, "Accounts And Classes", "AccountsAndClasses")
            .SetEnumValue(3, "Accounts And Customers ", "AccountsAndCustomers")
            .SetEnumValue(0, "None ", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbSummarizeBudgetColumnsBy
        With _enum
            ' Class is 1 and Customer 2 here, but in qbSummarizeBudgetRowsBy below Account takes
            ' 1, Class is 2 and Customer 3. A code chosen in one of these two lists does not carry
            ' over to the other.
            .SetEnumValue(1, "Class", "Class")
            .SetEnumValue(2, "Customer", "Customer")
            .SetEnumValue(3, "Date", "Date")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbSummarizeBudgetRowsBy
        With _enum
            .SetEnumValue(1, "Account", "Account")
            .SetEnumValue(2, "Class", "Class")
            .SetEnumValue(3, "Customer", "Customer")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' The 30 entries cover 0 to 29 with no gap. Class (3), Day (6) and Month (13) are listed
        ' after 17, and Week (28) and Year (29) come before Quarter (18).
        _enum.enumType = EnumType.qbSummarizeColumnsRowsBy
        With _enum
            .SetEnumValue(0, "None", "None")
            .SetEnumValue(1, "Account", "Account")
            .SetEnumValue(2, "Balance Sheet", "BalanceSheet")
            .SetEnumValue(4, "Customer", "Customer")
            .SetEnumValue(5, "Customer Type", "CustomerType")
            .SetEnumValue(7, "Employee", "Employee")
            ' The time-period entries are spread through the codes and are not ranked by length:
            ' Day 6, Four Week 8, Half Month 9, Month 13, Quarter 18, Two Week 25, Week 28 and
            ' Year 29. Comparing codes cannot tell a shorter period from a longer one.
            .SetEnumValue(8, "Four Week", "FourWeek")
            .SetEnumValue(9, "Half Month", "HalfMonth")
            .SetEnumValue(10, "Income Statement", "IncomeStatement")
            .SetEnumValue(11, "Item Detail", "ItemDetail")
            .SetEnumValue(12, "Item Type", "ItemType")
            .SetEnumValue(14, "Payee", "Payee")
            .SetEnumValue(15, "Payment Method", "PaymentMethod")
            .SetEnumValue(16, "Payroll Item Detail", "PayrollItemDetail")
            .SetEnumValue(17, "Payroll Ytd Detail", "PayrollYtdDetail")
            ' Class is 3 here, against 1 in the budget column list and 2 in the budget row list.
            ' Customer is 4 here, against 2 and 3 in those lists.
            .SetEnumValue(3, "Class", "Class")
            .SetEnumValue(6, "Day", "Day")
            .SetEnumValue(13, "Month", "Month")
            .SetEnumValue(28, "Week", "Week")
            .SetEnumValue(29, "Year", "Year")
            .SetEnumValue(18, "Quarter", "Quarter")
            .SetEnumValue(19, "Sales Rep", "SalesRep")
            .SetEnumValue(20, "Sales Tax Code", "SalesTaxCode")
            .SetEnumValue(21, "Ship Method", "ShipMethod")
            .SetEnumValue(22, "Tax Line", "TaxLine")
            .SetEnumValue(23, "Terms", "Terms")
            .SetEnumValue(24, "Total Only", "TotalOnly")
            .SetEnumValue(25, "Two Week", "TwoWeek")
            .SetEnumValue(26, "Vendor", "Vendor")
            .SetEnumValue(27, "Vendor Type", "VendorType")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportBasis
        With _enum
            .SetEnumValue(1, "Accrual", "Accrual")
            .SetEnumValue(2, "Cash", "Cash")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportCalendar
        With _enum
            .SetEnumValue(1, "Calendar Year", "CalendarYear")
            .SetEnumValue(2, "Fiscal Year", "FiscalYear")
            .SetEnumValue(3, "Tax Year", "TaxYear")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReturnColumnsRows
        With _enum
            .SetEnumValue(1, "Active Only", "ActiveOnly")
            ' All is 3 and Non Zero is 2, so codes do not follow list order.
            .SetEnumValue(3, "All", "All")
            .SetEnumValue(2, "Non Zero", "NonZero")
            .SetEnumValue(0, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbReportByGroup
        With _enum
            ' Codes 1 to 12 follow list order, with no None and no 0, and Custom closes the list
            ' at 12.
            .SetEnumValue(1, "Company And Financial", "CompanyAndFinancial")
            .SetEnumValue(2, "Customers And Receivables", "CustomersAndReceivables")
            .SetEnumValue(3, "Sales", "Sales")
            .SetEnumValue(4, "Jobs And Time", "JobsAndTime")
            .SetEnumValue(5, "Vendors And Payables", "VendorsAndPayables")
            .SetEnumValue(6, "Purchases", "Purchases")
            .SetEnumValue(7, "Inventory", "Inventory")
            .SetEnumValue(8, "Employees And Payroll", "EmployeesAndPayroll")
            .SetEnumValue(9, "Banking", "Banking")
            .SetEnumValue(10, "Accountant And Taxes", "AccountantAndTaxes")
            .SetEnumValue(11, "Budgets", "Budgets")
            .SetEnumValue(12, "Custom", "Custom")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbColumnsDataType
        With _enum
            ' Label at 14 and TEXT at 15 break the TYPE pattern of codes 1 to 13. EnumType at 5 is
            ' only text here and has no link to the EnumType values that tag these lists. Label is
            ' also 35 in qbReportColType and label is 9 in qbRowType.
            .SetEnumValue(0, "None", "None")
            .SetEnumValue(1, "AMTTYPE", "AMTTYPE")
            .SetEnumValue(2, "BOOLTYPE", "BOOLTYPE")
            .SetEnumValue(3, "DATETIMETYPE", "DATETIMETYPE")
            .SetEnumValue(4, "DATETYPE", "DATETYPE")
            .SetEnumValue(5, "EnumType", "EnumType")
            .SetEnumValue(6, "GUIDTYPE", "GUIDTYPE")
            .SetEnumValue(7, "IDTYPE", "IDTYPE")
            .SetEnumValue(8, "INTTYPE", "INTTYPE")
            .SetEnumValue(9, "PERCENTTYPE", "PERCENTTYPE")
            .SetEnumValue(10, "PRICETYPE", "PRICETYPE")
            .SetEnumValue(11, "QUANTYPE", "QUANTYPE")
            .SetEnumValue(12, "STRTYPE", "STRTYPE")
            .SetEnumValue(13, "TIMEINTERVALTYPE", "TIMEINTERVALTYPE")
            .SetEnumValue(14, "Label", "Label")
            .SetEnumValue(15, "TEXT", "TEXT")
        End With
        enums.Add(_enum)

        ' Internal names here start in lower case, such as account and customer, while other lists
        ' use Account and Customer. A case-sensitive comparison across lists will not match them.
        ' Class is named qbClass with code 2, and codes 10 and 11 are listed in reverse.
        _enum = New QBEnum
        _enum.enumType = EnumType.qbRowType
        With _enum
            .SetEnumValue(0, "None", "None")
            ' Each entry passes the same lower-case word as both label and internal name. For
            ' example, customer is 3 here while Customer is 14 in qbTableName, so the two differ
            ' in both case and code.
            .SetEnumValue(1, "account", "account")
            .SetEnumValue(3, "customer", "customer")
            .SetEnumValue(4, "customerMessage", "customerMessage")
            .SetEnumValue(5, "customerType", "customerType")
            .SetEnumValue(6, "employee", "employee")
            .SetEnumValue(7, "item", "item")
            .SetEnumValue(8, "jobType", "jobType")
            .SetEnumValue(9, "label", "label")
            .SetEnumValue(11, "memorizedReport", "memorizedReport")
            .SetEnumValue(10, "memorizedTxn", "memorizedTxn")
            .SetEnumValue(12, "name", "name")
            .SetEnumValue(13, "otherName", "otherName")
            .SetEnumValue(14, "paymentMethod", "paymentMethod")
            .SetEnumValue(15, "payrollItem", "payrollItem")
            .SetEnumValue(2, "qbClass", "qbClass")
            .SetEnumValue(16, "salesRep", "salesRep")
            .SetEnumValue(17, "salesTaxCode", "salesTaxCode")
            .SetEnumValue(18, "shipMethod", "shipMethod")
            .SetEnumValue(19, "state", "state")
            .SetEnumValue(20, "style", "style")
            .SetEnumValue(21, "terms", "terms")
            .SetEnumValue(22, "toDo", "toDo")
            .SetEnumValue(23, "vendor", "vendor")
            .SetEnumValue(24, "vendorType", "vendorType")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' There are 104 entries with codes 0 to 104, and code 75 is not used. Class (15) and Date
        ' (21) are listed out of code order, so position in this block does not equal code.
        _enum.enumType = EnumType.qbReportColType
        With _enum
            .SetEnumValue(0, "None", "None")
            .SetEnumValue(1, "Account", "Account")
            ' Address lines follow fixed offsets. Addr1 to Addr5 are 2 to 6 and Ship To Addr1 to
            ' Ship To Addr5 are 83 to 87, so address line n is code n + 1 and its ship-to form is
            ' n + 82.
            .SetEnumValue(2, "Addr1", "Addr1")
            .SetEnumValue(3, "Addr2", "Addr2")
            .SetEnumValue(4, "Addr3", "Addr3")
            .SetEnumValue(5, "Addr4", "Addr4")
            .SetEnumValue(6, "Addr5", "Addr5")
            .SetEnumValue(7, "Aging", "Aging")
            .SetEnumValue(8, "Amount", "Amount")
            .SetEnumValue(9, "Amount Difference", "AmountDifference")
            .SetEnumValue(10, "Average Cost", "AverageCost")
            .SetEnumValue(11, "Billed Date", "BilledDate")
            .SetEnumValue(12, "Billing Status", "BillingStatus")
            .SetEnumValue(13, "Blank", "Blank")
            .SetEnumValue(14, "Calculated Amount", "CalculatedAmount")
            .SetEnumValue(16, "Cleared Status", "ClearedStatus")
            .SetEnumValue(17, "Cost Price", "CostPrice")
            .SetEnumValue(18, "Create Date", "CreateDate")
            .SetEnumValue(19, "Credit", "Credit")
            .SetEnumValue(20, "Custom Field", "CustomField")
            .SetEnumValue(22, "Debit", "Debit")
            .SetEnumValue(23, "Delivery Date", "DeliveryDate")
            .SetEnumValue(24, "Due Date", "DueDate")
            .SetEnumValue(25, "Duration", "Duration")
            .SetEnumValue(26, "Earliest Receipt Date", "EarliestReceiptDate")
            .SetEnumValue(27, "Estimate Active", "EstimateActive")
            .SetEnumValue(28, "FOB", "FOB")
            .SetEnumValue(29, "Income Subject To Tax", "IncomeSubjectToTax")
            .SetEnumValue(30, "Invoiced", "Invoiced")
            .SetEnumValue(31, "Is Adjustment", "IsAdjustment")
            .SetEnumValue(32, "Item", "Item")
            .SetEnumValue(33, "Item Desc", "ItemDesc")
            .SetEnumValue(34, "Item Vendor", "ItemVendor")
            .SetEnumValue(35, "Label", "Label")
            .SetEnumValue(36, "Last Modified By", "LastModifiedBy")
            .SetEnumValue(37, "Latest Or Prior State", "LatestOrPriorState")
            .SetEnumValue(38, "Memo", "Memo")
            .SetEnumValue(39, "Modified Time", "ModifiedTime")
            .SetEnumValue(40, "Name", "Name")
            .SetEnumValue(41, "Name Account Number", "NameAccountNumber")
            .SetEnumValue(42, "Name Address", "NameAddress")
            .SetEnumValue(43, "Name City", "NameCity")
            .SetEnumValue(44, "Name Contact", "NameContact")
            .SetEnumValue(45, "Name Email", "NameEmail")
            .SetEnumValue(46, "Name Fax", "NameFax")
            .SetEnumValue(47, "Name Phone", "NamePhone")
            .SetEnumValue(48, "Name State", "NameState")
            .SetEnumValue(49, "Name Zip", "NameZip")
            .SetEnumValue(50, "Open Balance", "OpenBalance")
            .SetEnumValue(51, "Original Amount", "OriginalAmount")
            .SetEnumValue(52, "Paid Amount", "PaidAmount")
            .SetEnumValue(53, "Paid Status", "PaidStatus")
            .SetEnumValue(54, "Paid Through Date", "PaidThroughDate")
            .SetEnumValue(55, "Payment Method", "PaymentMethod")
            .SetEnumValue(56, "Payroll Item", "PayrollItem")
            .SetEnumValue(57, "Percent", "Percent")
            .SetEnumValue(58, "Percent Change", "PercentChange")
            .SetEnumValue(59, "Percent Of Total Retail", "PercentOfTotalRetail")
            .SetEnumValue(60, "Percent Of Total Value", "PercentOfTotalValue")
            .SetEnumValue(61, "Physical Count", "PhysicalCount")
            .SetEnumValue(62, "PONumber", "PONumber")
            .SetEnumValue(63, "Print Status", "PrintStatus")
            .SetEnumValue(64, "Progress Amount", "ProgressAmount")
            .SetEnumValue(65, "Progress Percent", "ProgressPercent")
            .SetEnumValue(21, "Date", "Date")
            .SetEnumValue(66, "Quantity", "Quantity")
            .SetEnumValue(67, "Quantity Available", "QuantityAvailable")
            .SetEnumValue(68, "Quantity On Hand", "QuantityOnHand")
            .SetEnumValue(69, "Quantity On Order", "QuantityOnOrder")
            .SetEnumValue(70, "Quantity On Pending Build", "QuantityOnPendingBuild")
            .SetEnumValue(71, "Quantity On Sales Order", "QuantityOnSalesOrder")
            .SetEnumValue(15, "Class", "Class")
            .SetEnumValue(72, "Received Quantity", "ReceivedQuantity")
            .SetEnumValue(73, "RefNumber", "RefNumber")
            .SetEnumValue(74, "Reorder Point", "ReorderPoint")
            .SetEnumValue(76, "Retail Value On Hand", "RetailValueOnHand")
            .SetEnumValue(77, "Running Balance", "RunningBalance")
            .SetEnumValue(78, "Sales Per Week", "SalesPerWeek")
            .SetEnumValue(79, "Sales Rep", "SalesRep")
            .SetEnumValue(80, "Sales Tax Code", "SalesTaxCode")
            .SetEnumValue(81, "Ship Date", "ShipDate")
            .SetEnumValue(82, "Ship Method", "ShipMethod")
            .SetEnumValue(83, "Ship To Addr1", "ShipToAddr1")
            .SetEnumValue(84, "Ship To Addr2", "ShipToAddr2")
            .SetEnumValue(85, "Ship To Addr3", "ShipToAddr3")
            .SetEnumValue(86, "Ship To Addr4", "ShipToAddr4")
            .SetEnumValue(87, "Ship To Addr5", "ShipToAddr5")
            .SetEnumValue(88, "SO Number", "SONumber")
            .SetEnumValue(89, "Source Name", "SourceName")
            .SetEnumValue(90, "Split Account", "SplitAccount")
            .SetEnumValue(91, "SSN Or Tax ID", "SSNOrTaxID")
            .SetEnumValue(92, "Suggested Reorder", "SuggestedReorder")
            .SetEnumValue(93, "Tax Line", "TaxLine")
            .SetEnumValue(94, "Tax Table Version", "TaxTableVersion")
            .SetEnumValue(95, "Terms", "Terms")
            .SetEnumValue(96, "Total", "Total")
            .SetEnumValue(97, "Txn ID", "TxnID")
            .SetEnumValue(98, "Txn Number", "TxnNumber")
            .SetEnumValue(99, "Txn Type", "TxnType")
            .SetEnumValue(100, "Unit Price", "UnitPrice")
            .SetEnumValue(101, "User Edit", "UserEdit")
            .SetEnumValue(102, "Value On Hand", "ValueOnHand")
            .SetEnumValue(103, "Wage Base", "WageBase")
            .SetEnumValue(104, "Wage Base Tips", "WageBaseTips")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbRowCategory
        With _enum
            ' The codes are 1 to 4, with no None and no 0, so a zero code names no row category.
            .SetEnumValue(1, "Data Row", "DataRow")
            ' Subtotal Row (3) is listed before Text Row (2).
            .SetEnumValue(3, "Subtotal Row", "SubtotalRow")
            .SetEnumValue(2, "Text Row", "TextRow")
            .SetEnumValue(4, "Total Row", "TotalRow")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Codes differ from qbAccountTypeFilter for the same kind of account. Bank is 3 here and
        ' 10 there, and Equity is 6 here and 18 there. This list has no None entry and no code 0.
        _enum.enumType = EnumType.qbAccountType
        With _enum
            ' Codes 1 to 16 follow list order with no gap. The entries are single account types,
            ' such as Income (9) and Expense (7). qbAccountTypeFilter has no plain Income or
            ' Expense entry, only combined ones such as Income And Expense.
            .SetEnumValue(1, "Accounts Payable", "AccountsPayable")
            .SetEnumValue(2, "Accounts Receivable", "AccountsReceivable")
            .SetEnumValue(3, "Bank", "Bank")
            .SetEnumValue(4, "Cost Of Goods Sold", "CostOfGoodsSold")
            .SetEnumValue(5, "Credit Card", "CreditCard")
            .SetEnumValue(6, "Equity", "Equity")
            .SetEnumValue(7, "Expense", "Expense")
            .SetEnumValue(8, "FixedAsset", "FixedAsset")
            .SetEnumValue(9, "Income", "Income")
            .SetEnumValue(10, "Long Term Liability", "LongTermLiability")
            .SetEnumValue(11, "Non Posting", "NonPosting")
            .SetEnumValue(12, "Other Asset", "OtherAsset")
            .SetEnumValue(13, "Other Current Asset", "OtherCurrentAsset")
            .SetEnumValue(14, "Other Current Liability", "OtherCurrentLiability")
            .SetEnumValue(15, "Other Expense", "OtherExpense")
            .SetEnumValue(16, "Other Income", "OtherIncome")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbActiveStatus
        With _enum
            ' All is 3 here, but 1 in qbPaidStatus and qbTxnTypeFilter and 3 in
            ' qbReturnColumnsRows, so the code for All depends on the list.
            .SetEnumValue(1, "Active Only", "ActiveOnly")
            .SetEnumValue(2, "Inactive Only", "InactiveOnly")
            .SetEnumValue(3, "All", "All")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbMatchCriterion
        With _enum
            ' The codes are 1 to 3, with no 0, so a zero code matches no criterion here.
            .SetEnumValue(1, "Starts With", "StartsWith")
            .SetEnumValue(2, "Contains", "Contains")
            .SetEnumValue(3, "Ends With", "EndsWith")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbPaidStatus
        With _enum
            .SetEnumValue(1, "All", "All")
            .SetEnumValue(2, "Paid Only", "PaidOnly")
            .SetEnumValue(3, "Not Paid Only", "NotPaidOnly")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.qbTransactionPaidStatus
        With _enum
            .SetEnumValue(1, "Either", "Either")
            .SetEnumValue(2, "Closed", "Closed")
            .SetEnumValue(3, "Open", "Open")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.CRReportType
        With _enum
            ' The codes are 1 to 3, with no 0. BalanceSheet is code 2 here, and it is also the
            ' internal name of code 2 in qbSummarizeColumnsRowsBy and of code 9 in
            ' qbAccountTypeFilter.
            .SetEnumValue(1, "Profit And Loss", "ProfitAndLoss")
            .SetEnumValue(2, "Balance Sheet", "BalanceSheet")
            .SetEnumValue(3, "Trial Blance", "TrialBlance")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' None is code 1 here, and code 0 is not defined.
        _enum.enumType = EnumType.MappingType
        With _enum
            .SetEnumValue(1, "None", "None")
            .SetEnumValue(2, "Import", "Import")
            .SetEnumValue(3, "Export", "Export")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' None is 0. Codes 1 to 5 run from Less Than to Greater Than Equal.
        _enum.enumType = EnumType.qbOperator
        With _enum
            .SetEnumValue(0, "None", "None")
            ' Opposite comparisons sum to 6. The negation of Less Than (1) is Greater Than Equal
            ' (5), and the negation of Less Than Equal (2) is Greater Than (4). Equal (3) has no
            ' negation in this list, and None (0) falls outside the rule.
            .SetEnumValue(1, "Less Than", "LessThan")
            .SetEnumValue(2, "Less Than Equal", "LessThanEqual")
            .SetEnumValue(3, "Equal", "Equal")
            .SetEnumValue(4, "Greater Than", "GreaterThan")
            .SetEnumValue(5, "Greater Than Equal", "GreaterThanEqual")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' None is code 12, the highest, not 0. Code 0 opens the help file, so a zero default
        ' selects that action. Email Log Files is 11 but is listed between 4 and 5.
        _enum.enumType = EnumType.ShortCuts
        With _enum
            .SetEnumValue(0, "Open Help File", "OpenHelpFile")
            .SetEnumValue(1, "Activate License", "ActivateLicense")
            ' The Add and View shortcuts for the same item are six codes apart: Add Company File
            ' is 2 and View Company File 8, Add Database 3 and View Database 9, and Add Task 4 and
            ' View Task 10.
            .SetEnumValue(2, "Add Company File", "AddCompanyFile")
            .SetEnumValue(3, "Add Database", "AddDatabase")
            .SetEnumValue(4, "Add Task", "AddTask")
            .SetEnumValue(11, "Email Log Files", "EmailLogFiles")
            .SetEnumValue(5, "Open Log Files", "OpenLogFiles")
            .SetEnumValue(7, "Run Task", "RunTask")
            .SetEnumValue(6, "Settings", "Settings")
            .SetEnumValue(8, "View Company File", "ViewCompanyFile")
            .SetEnumValue(9, "View Database", "ViewDatabase")
            .SetEnumValue(10, "View Task", "ViewTask")
            .SetEnumValue(12, "None", "None")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' These codes differ from qbReportColType for the same column. Amount is 4 here and 8
        ' there, and Account is 2 here and 1 there. This list starts at 2, with no code 1 and no
        ' None entry. It holds Currency, Exchange Rate and Serial Or Lot Number, which
        ' qbReportColType lacks. Codes 2 through 76 are all used, with Class (10), Date (15) and
        ' DueDate (18) listed late.
        _enum.enumType = EnumType.qbIncludeColumn
        With _enum
            .SetEnumValue(2, "Account", "Account")
            .SetEnumValue(3, "Aging", "Aging")
            ' There is no fixed offset to qbReportColType. Memo is 28 here and 38 there, a gap of
            ' 10, while Quantity is 51 here and 66 there, a gap of 15. Converting a column code
            ' between the two lists must go through the internal name.
            .SetEnumValue(4, "Amount", "Amount")
            .SetEnumValue(5, "Amount Difference", "AmountDifference")
            .SetEnumValue(6, "Average Cost", "AverageCost")
            .SetEnumValue(7, "Billed Date", "BilledDate")
            .SetEnumValue(8, "Billing Status", "BillingStatus")
            .SetEnumValue(9, "Calculated Amount", "CalculatedAmount")
            .SetEnumValue(11, "Cleared Status", "ClearedStatus")
            .SetEnumValue(12, "Cost Price", "CostPrice")
            .SetEnumValue(13, "Credit", "Credit")
            .SetEnumValue(14, "Currency", "Currency")
            .SetEnumValue(16, "Debit", "Debit")
            .SetEnumValue(17, "Delivery Date", "DeliveryDate")
            .SetEnumValue(19, "Estimate Active", "EstimateActive")
            .SetEnumValue(20, "Exchange Rate", "ExchangeRate")
            .SetEnumValue(21, "FOB", "FOB")
            .SetEnumValue(22, "Income Subject To Tax", "IncomeSubjectToTax")
            .SetEnumValue(23, "Invoiced", "Invoiced")
            .SetEnumValue(24, "Item", "Item")
            .SetEnumValue(25, "Item Desc", "ItemDesc")
            .SetEnumValue(26, "Last Modified By", "LastModifiedBy")
            .SetEnumValue(27, "Latest Or Prior State", "LatestOrPriorState")
            .SetEnumValue(28, "Memo", "Memo")
            .SetEnumValue(29, "Modified Time", "ModifiedTime")
            .SetEnumValue(30, "Name", "Name")
            .SetEnumValue(31, "Name Account Number", "NameAccountNumber")
            .SetEnumValue(32, "Name Address", "NameAddress")
            .SetEnumValue(33, "Name City", "NameCity")
            .SetEnumValue(34, "Name Contact", "NameContact")
            .SetEnumValue(35, "Name Email", "NameEmail")
            .SetEnumValue(36, "Name Fax", "NameFax")
            .SetEnumValue(37, "Name Phone", "NamePhone")
            .SetEnumValue(38, "Name State", "NameState")
            .SetEnumValue(39, "Name Zip", "NameZip")
            .SetEnumValue(40, "Open Balance", "OpenBalance")
            .SetEnumValue(41, "Original Amount", "OriginalAmount")
            .SetEnumValue(42, "Paid Amount", "PaidAmount")
            .SetEnumValue(43, "Paid Status", "PaidStatus")
            .SetEnumValue(44, "Paid Through Date", "PaidThroughDate")
            .SetEnumValue(45, "Payment Method", "PaymentMethod")
            .SetEnumValue(46, "Payroll Item", "PayrollItem")
            ' Some labels are spaced differently from qbReportColType even though the internal
            ' names agree. Examples are PO Number here against PONumber there, Ref Number against
            ' RefNumber, and DueDate against Due Date. Matching across the two lists by internal
            ' name avoids these label differences.
            .SetEnumValue(47, "PO Number", "PONumber")
            .SetEnumValue(48, "Print Status", "PrintStatus")
            .SetEnumValue(49, "Progress Amount", "ProgressAmount")
            .SetEnumValue(50, "Progress Percent", "ProgressPercent")
            .SetEnumValue(10, "Class", "Class")
            .SetEnumValue(15, "Date", "Date")
            .SetEnumValue(18, "DueDate", "DueDate")
            .SetEnumValue(51, "Quantity", "Quantity")
            .SetEnumValue(52, "Quantity Available", "QuantityAvailable")
            .SetEnumValue(53, "Quantity On Hand", "QuantityOnHand")
            .SetEnumValue(54, "Quantity On Sales Order", "QuantityOnSalesOrder")
            .SetEnumValue(55, "Received Quantity", "ReceivedQuantity")
            .SetEnumValue(56, "Ref Number", "RefNumber")
            .SetEnumValue(57, "Running Balance", "RunningBalance")
            .SetEnumValue(58, "Sales Rep", "SalesRep")
            .SetEnumValue(59, "Sales Tax Code", "SalesTaxCode")
            .SetEnumValue(60, "Serial Or Lot Number", "SerialOrLotNumber")
            .SetEnumValue(61, "Ship Date", "ShipDate")
            .SetEnumValue(62, "Ship Method", "ShipMethod")
            .SetEnumValue(63, "Source Name", "SourceName")
            .SetEnumValue(64, "Split Account", "SplitAccount")
            .SetEnumValue(65, "SSN Or Tax ID", "SSNOrTaxID")
            .SetEnumValue(66, "Tax Line", "TaxLine")
            .SetEnumValue(67, "Tax Table Version", "TaxTableVersion")
            .SetEnumValue(68, "Terms", "Terms")
            .SetEnumValue(69, "Txn ID", "TxnID")
            .SetEnumValue(70, "Txn Number", "TxnNumber")
            .SetEnumValue(71, "Txn Type", "TxnType")
            .SetEnumValue(72, "Unit Price", "UnitPrice")
            .SetEnumValue(73, "User Edit", "UserEdit")
            .SetEnumValue(74, "Value On Hand", "ValueOnHand")
            .SetEnumValue(75, "Wage Base", "WageBase")
            .SetEnumValue(76, "Wage Base Tips", "WageBaseTips")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        _enum.enumType = EnumType.SchedulerServerStatus
        ' In this list the second argument is the compact word and the third holds the spaced
        ' text, the reverse of lists such as qbReportName. A lookup of code 3 by internal name
        ' therefore needs "Running Task". Pause is 2 and Running is 1, so list order is not code
        ' order.
        With _enum
            ' Idle takes 0, so a zero or default status reads as Idle. By label, codes 3 to 5 are
            ' all running-task states, so a test of code >= 3 selects all three.
            .SetEnumValue(0, "Idle", "Idle")
            .SetEnumValue(2, "Pause", "Pause")
            .SetEnumValue(1, "Running", "Running")
            .SetEnumValue(3, "RunningTask", "Running Task")
            .SetEnumValue(4, "IxlaTraUIRunningTask", "IxlaTraUI Running Task")
            .SetEnumValue(5, "IxlaTraConsoleRunningTask", "IxlaTra Console Running Task")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' Only codes 1 and 2 are defined; no entry has code 0.
        _enum.enumType = EnumType.TaskPopulateStatus
        With _enum
            ' Code 2 is the only way to mark the stopped state.
            .SetEnumValue(1, "Running", "Running")
            .SetEnumValue(2, "Stoped", "Stoped")
        End With
        enums.Add(_enum)

        _enum = New QBEnum
        ' The entries are listed alphabetically, but the codes rise from coarsest to finest unit:
        ' Year 1, Month 2, Day 3, Hour 4, Minute 5, Second 6. A code of 3 or more therefore means
        ' day precision or finer.
        _enum.enumType = EnumType.DateTruncate
        With _enum
            .SetEnumValue(3, "Day", "Day")
            .SetEnumValue(4, "Hour", "Hour")
            .SetEnumValue(5, "Minute", "Minute")
            .SetEnumValue(2, "Month", "Month")
            .SetEnumValue(6, "Second", "Second")
            ' Year, the coarsest unit, is set last with code 1. No entry takes 0, so a zero code
            ' selects no unit here.
            .SetEnumValue(1, "Year", "Year")
        End With
        enums.Add(_enum)
    End Sub
End Class
