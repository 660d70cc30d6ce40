''' <summary>
''' Key of QBEnumerations.GetQBEnumByEnumType: one member per list, in the order the lists are built.
''' </summary>
Public Enum EnumType
    qbDateMacro = 0
    LogStatusCode = 1
    DatabaseType = 2
    CRDatabaseType = 3
    TaskOperation = 4
    RunTaskEvery = 5
    BeginTheTask = 6
    DaysOfTheWeek = 7
    qbTableName = 8
    qbReportType = 9
    qbAccountTypeFilter = 10
    qbItemTypeFilter = 11
    qbReportDateMacro = 12
    qbEntityTypeFilter = 13
    qbTxnTypeFilter = 14
    qbReportDetailLevelFilter = 15
    qbReportPostingStatusFilter = 16
    qbReportName = 17
    qbIncludeAccounts = 18
    qbReportAsOf = 19
    qbBudgetCriterion = 20
    qbSummarizeBudgetColumnsBy = 21
    qbSummarizeBudgetRowsBy = 22
    qbSummarizeColumnsRowsBy = 23
    qbReportBasis = 24
    qbReportCalendar = 25
    qbReturnColumnsRows = 26
    qbReportByGroup = 27
    qbColumnsDataType = 28
    qbRowType = 29
    qbReportColType = 30
    qbRowCategory = 31
    qbAccountType = 32
    qbActiveStatus = 33
    qbMatchCriterion = 34
    qbPaidStatus = 35
    qbTransactionPaidStatus = 36
    CRReportType = 37
    MappingType = 38
    qbOperator = 39
    ShortCuts = 40
    qbIncludeColumn = 41
    SchedulerServerStatus = 42
    TaskPopulateStatus = 43
    DateTruncate = 44
End Enum

''' <summary>
''' Codes of the DatabaseType list, stored as a database's DbType. Members from 100 name products the tool does not serve; no file stores them.
''' </summary>
Public Enum DatabaseType
    Access = 0
    MySQL = 1
    SQLServer = 2
    Oracle = 3
    Azure = 4
    PervasiveSQL = 100
    SQLBase = 101
    PostgreSQL = 102
    CSV = 103
    Firebird = 104
    QBFC = 105
    API = 106
    QBPOSv3 = 107
    QBPOSv5 = 108
    ilSDK = 109
    Manual = 110
    ODBC = 111
    QBXML = 112
    QODBC = 113
    Xml = 114
End Enum

''' <summary>
''' Codes of the qbTableName list, stored in mappings. Group (0), SalesRep (28) and the members from 100 have no entry in the list.
''' </summary>
Public Enum qbTableName
    qbGroup = 0
    Account = 1
    SalesTaxCode = 2
    ItemService = 3
    ItemInventory = 4
    ItemNonInventory = 5
    ItemOtherCharge = 6
    ItemSubtotal = 7
    ItemGroup = 8
    ItemDiscount = 9
    ItemPayment = 10
    ItemSalesTax = 11
    ItemSalesTaxGroup = 12
    [Class] = 13
    Customer = 14
    PaymentMethod = 15
    CustomerType = 16
    JobType = 17
    VendorType = 18
    ShipMethod = 19
    Vendor = 20
    OtherName = 21
    JournalEntry = 22
    Bill = 23
    StandardTerms = 24
    DateDrivenTerms = 25
    Employee = 26
    Check = 27
    SalesRep = 28
    PurchaseOrder = 29
    CustomerMessage = 30
    ToDo = 31
    VendorCredit = 32
    CreditCardCharge = 33
    CreditCardCredit = 34
    TimeTracking = 35
    Invoice = 36
    PayrollItemWage = 37
    SalesReceipt = 38
    CreditMemo = 39
    Estimate = 40
    ReceivePayment = 41
    Deposit = 43
    Item = 44
    Entity = 45
    Terms = 46
    Charge = 47
    InventoryAdjustment = 49
    ReceivePaymentToDeposit = 50
    SalesTaxPaymentChecks = 51
    SalesOrder = 52
    PayrollItemNonWage = 53
    ItemFixedAsset = 54
    ItemReceipt = 55
    Template = 56
    PriceLevel = 57
    BillPaymentCheck = 58
    BillPaymentCreditCard = 59
    ARRefundCreditCard = 60
    BuildAssembly = 61
    Vehicle = 62
    VehicleMileage = 63
    CustomFieldDefinitions = 64
    Currency = 65
    UnitOfMeasure = 66
    Company = 67
    BillingRate = 68
    Transaction = 69
    InventorySite = 70
    ItemSites = 71
    TransferInventory = 72
    Transfer = 73
    ItemInventoryAssembly = 77
    Preferences = 78
    Host = 79
    None = 80
    ListMerge = 81
    WorkersCompCode = 82
    AccountTaxLineInfo = 100
    BillPaymentCheckGroup = 101
    ListDeleted = 102
    PriceLevelPerItem = 103
    TemplatePerCOGSAccount = 104
    TxnDeleted = 105
    SpecialAccount = 106
    SpecialItem = 107
    ST_ClassRef = 108
    ST_CustomerMsgRef = 109
    ST_EmployeeRet = 110
    ST_OtherName = 111
    ST_OtherNameRet = 112
    ST_PriceLevel = 113
    ST_SalesRepRef = 114
    ST_UnitOfMeasureSetRet = 115
    ST_Customer = 116
End Enum

''' <summary>
''' Codes of the qbDateMacro list in QBEnumerations.
''' </summary>
Public Enum qbDateMacro
    Custom = 0
    All = 1
End Enum

''' <summary>
''' Codes of the qbReportDateMacro list in QBEnumerations.
''' </summary>
Public Enum qbReportDateMacro
    Custom = 0
    All = 1
    Today = 2
    ThisWeek = 3
    ThisWeekToDate = 4
    ThisMonth = 5
    ThisMonthToDate = 6
    ThisQuarter = 7
    ThisQuarterToDate = 8
    ThisYear = 9
    ThisYearToDate = 10
    Yesterday = 11
    LastWeek = 12
    LastWeekToDate = 13
    LastMonth = 14
    LastMonthToDate = 15
    LastQuarter = 16
    LastQuarterToDate = 17
    LastYear = 18
    LastYearToDate = 19
    NextWeek = 20
    NextFourWeeks = 21
    NextMonth = 22
    NextQuarter = 23
    NextYear = 24
End Enum

''' <summary>
''' Codes of the TaskOperation list, stored as a task's Operation. Delete, Edit and Void have no entry in the list.
''' </summary>
Public Enum TaskOperation
    Populate = 1
    Refresh = 2
    UpdateQuickBooks = 3
    RefreshDatabaseAndUpdateQuickBooks = 4
    PopulateReport = 5
    Delete = 100
    Edit = 101
    Void = 102
End Enum

''' <summary>
''' Codes of the MappingType list in QBEnumerations.
''' </summary>
Public Enum MappingType
    Import = 2
End Enum

''' <summary>
''' Codes of the DateTruncate list in QBEnumerations.
''' </summary>
Public Enum DateTruncate
    Year = 1
    Month = 2
    Day = 3
    Hour = 4
    Minute = 5
End Enum

''' <summary>
''' Codes of the qbActiveStatus list in QBEnumerations.
''' </summary>
Public Enum qbActiveStatus
    All = 3
End Enum

''' <summary>
''' Codes of the qbReportType list in QBEnumerations.
''' </summary>
Public Enum qbReportType
    AgingReport = 1
    BudgetSummaryReport = 2
    GeneralDetailReport = 5
    GeneralSummaryReport = 6
End Enum

''' <summary>
''' Codes of the qbReportName list, stored in the report settings. Members from 100 have no entry in the list.
''' </summary>
Public Enum qbReportName
    ProfitAndLossByClass = 61
    ProfitAndLossStandard = 64
    NewCustomerSales = 100
    NewItemSales = 101
    NewPayeeExpenses = 102
    NewVendorPurchases = 103
    PayrollPaycheckListDetail = 104
    PayrollPaycheckListSummary = 105
    ProfitLossByClassDetail = 106
End Enum

''' <summary>
''' Codes of the qbReportByGroup list in QBEnumerations.
''' </summary>
Public Enum qbReportByGroup
    CompanyAndFinancial = 1
End Enum

''' <summary>
''' Codes of the qbRowCategory list in QBEnumerations.
''' </summary>
Public Enum qbRowCategory
    DataRow = 1
    TextRow = 2
    SubtotalRow = 3
    TotalRow = 4
End Enum

''' <summary>
''' Codes of the qbRowType list in QBEnumerations.
''' </summary>
Public Enum qbRowType
    None = 0
End Enum

''' <summary>
''' Codes of the qbReportColType list. RowData marks a column with no known ColType; it and the members after it have no entry in the list.
''' </summary>
Public Enum qbReportColType
    None = 0
    RowData = 200
    EmployeeName = 201
    ItemService = 202
    RateHour = 203
End Enum

''' <summary>
''' Codes of the qbColumnsDataType list. The qbColDT members have no entry in the list.
''' </summary>
Public Enum qbColumnsDataType
    None = 0
    STRTYPE = 12
    qbColDTAlphaNumeric = 100
    qbColDTBool = 101
    qbColDTCurrency = 102
    qbColDTDate = 103
    qbColDTDateTime = 104
    qbColDTEmail = 105
    qbColDTEnumetared = 106
    qbColDTFloat = 107
    qbColDTInteger = 108
    qbColDTNumeric = 109
    qbColDTNumericWithDecimals = 110
    qbColDTPhone = 111
    qbColDTQBList = 112
    qbColDTText = 113
    qbColDTTextBox = 114
    qbColDTUnknown = 115
End Enum

''' <summary>
''' Codes of the qbReportBasis list in QBEnumerations.
''' </summary>
Public Enum qbReportBasis
    None = 0
End Enum

''' <summary>
''' Codes of the qbReturnColumnsRows list in QBEnumerations.
''' </summary>
Public Enum qbReturnColumnsRows
    None = 0
End Enum

''' <summary>
''' Codes of the qbReportDetailLevelFilter list. NotSet (0) has no entry: the filter is then not sent.
''' </summary>
Public Enum qbReportDetailLevelFilter
    NotSet = 0
End Enum

''' <summary>
''' Codes of the qbItemTypeFilter list in QBEnumerations.
''' </summary>
Public Enum qbItemTypeFilter
    None = 1
End Enum

''' <summary>
''' Codes of the qbEntityTypeFilter list in QBEnumerations.
''' </summary>
Public Enum qbEntityTypeFilter
    None = 0
End Enum

''' <summary>
''' Codes of the qbAccountTypeFilter list in QBEnumerations.
''' </summary>
Public Enum qbAccountTypeFilter
    None = 0
End Enum

''' <summary>
''' Codes of the qbBudgetCriterion list in QBEnumerations.
''' </summary>
Public Enum qbBudgetCriterion
    None = 0
End Enum

''' <summary>
''' Codes of the qbReportPostingStatusFilter list in QBEnumerations.
''' </summary>
Public Enum qbReportPostingStatusFilter
    None = 0
    Posting = 3
End Enum

''' <summary>
''' Codes of the qbSummarizeColumnsRowsBy list in QBEnumerations.
''' </summary>
Public Enum qbSummarizeColumnsRowsBy
    None = 0
    TotalOnly = 24
End Enum

''' <summary>
''' Codes of the qbSummarizeBudgetColumnsBy list in QBEnumerations.
''' </summary>
Public Enum qbSummarizeBudgetColumnsBy
    None = 0
End Enum

''' <summary>
''' Codes of the qbSummarizeBudgetRowsBy list in QBEnumerations.
''' </summary>
Public Enum qbSummarizeBudgetRowsBy
    None = 0
End Enum

''' <summary>
''' Codes of the qbIncludeAccounts list in QBEnumerations.
''' </summary>
Public Enum qbIncludeAccounts
    None = 0
End Enum

''' <summary>
''' Codes of the qbReportAsOf list in QBEnumerations.
''' </summary>
Public Enum qbReportAsOf
    None = 0
End Enum

''' <summary>
''' Codes of the qbReportCalendar list in QBEnumerations.
''' </summary>
Public Enum qbReportCalendar
    None = 0
End Enum

''' <summary>
''' Codes of the DaysOfTheWeek list in QBEnumerations.
''' </summary>
Public Enum DaysOfTheWeek
    Sunday = 1
    Monday = 2
    Tuesday = 3
    Wednesday = 4
    Thursday = 5
    Friday = 6
    Saturday = 7
End Enum

''' <summary>
''' Codes of the qbTxnTypeFilter list in QBEnumerations.
''' </summary>
Public Enum qbTxnTypeFilter
    All = 1
    ARRefundCreditCard = 2
    Bill = 3
    BillPaymentCheck = 4
    BillPaymentCreditCard = 5
    BuildAssembly = 6
    Charge = 7
    Check = 8
    CreditCardCharge = 9
    CreditCardCredit = 10
    CreditMemo = 11
    Deposit = 12
    Estimate = 13
    InventoryAdjustment = 14
    Invoice = 15
    ItemReceipt = 16
    JournalEntry = 17
    LiabilityAdjustment = 18
    Paycheck = 19
    PayrollLiabilityCheck = 20
    PurchaseOrder = 21
    ReceivePayment = 22
    SalesOrder = 23
    SalesReceipt = 24
    SalesTaxPaymentCheck = 25
    Transfer = 26
    VendorCredit = 27
    YTDAdjustment = 28
End Enum

''' <summary>
''' Codes of the qbIncludeColumn list in QBEnumerations.
''' </summary>
Public Enum qbIncludeColumn
    Account = 2
    Aging = 3
    Amount = 4
    AmountDifference = 5
    AverageCost = 6
    BilledDate = 7
    BillingStatus = 8
    CalculatedAmount = 9
    ClearedStatus = 11
    CostPrice = 12
    Credit = 13
    Currency = 14
    Debit = 16
    DeliveryDate = 17
    EstimateActive = 19
    ExchangeRate = 20
    FOB = 21
    IncomeSubjectToTax = 22
    Invoiced = 23
    Item = 24
    ItemDesc = 25
    LastModifiedBy = 26
    LatestOrPriorState = 27
    Memo = 28
    ModifiedTime = 29
    Name = 30
    NameAccountNumber = 31
    NameAddress = 32
    NameCity = 33
    NameContact = 34
    NameEmail = 35
    NameFax = 36
    NamePhone = 37
    NameState = 38
    NameZip = 39
    OpenBalance = 40
    OriginalAmount = 41
    PaidAmount = 42
    PaidStatus = 43
    PaidThroughDate = 44
    PaymentMethod = 45
    PayrollItem = 46
    PONumber = 47
    PrintStatus = 48
    ProgressAmount = 49
    ProgressPercent = 50
    [Class] = 10
    [Date] = 15
    DueDate = 18
    Quantity = 51
    QuantityAvailable = 52
    QuantityOnHand = 53
    QuantityOnSalesOrder = 54
    ReceivedQuantity = 55
    RefNumber = 56
    RunningBalance = 57
    SalesRep = 58
    SalesTaxCode = 59
    SerialOrLotNumber = 60
    ShipDate = 61
    ShipMethod = 62
    SourceName = 63
    SplitAccount = 64
    SSNOrTaxID = 65
    TaxLine = 66
    TaxTableVersion = 67
    Terms = 68
    TxnID = 69
    TxnNumber = 70
    TxnType = 71
    UnitPrice = 72
    UserEdit = 73
    ValueOnHand = 74
    WageBase = 75
    WageBaseTips = 76
End Enum

''' <summary>
''' Type of SalesLineAdd.Quantity.
''' </summary>
Public Enum CountType
    None = 0
End Enum
