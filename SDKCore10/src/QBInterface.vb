' Holds one long-lived, event-wired instance of each entity and transaction handler type, along
' with this class's own task, status and record events, a public stop flag and a private
' access-code string. Every handler object is created by a field initializer, so all of them exist
' before the empty constructor body runs. Each one is declared WithEvents, so any method bound to
' it with a Handles clause receives its events. Events raised by this class reach only callers who
' subscribed before they were raised.
Imports System
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal

Imports QBFC13Lib
Imports SDKDB10.DB
Imports Enumerations.Enumerations
Imports DBconnect

Imports LSSchedulerServerController.LSSchedulerServerModule
Imports LSEmailNotification.LSEmailer
Imports LSQBStatistics.LSStatistics
Imports LSLog.LSLogger
Imports System.Threading.Thread

#Region "Namespace"
#End Region

''' <summary>
''' Summary description for QBInterface.
''' </summary>
Partial Public Class QBInterface

    ''' <summary>
    ''' Field initializers run before this empty body, in declaration order. By the time New
    ''' returns, every handler field below holds a fresh instance, and any Handles-bound methods are
    ''' already attached to it.
    ''' </summary>
    Public Sub New()
    End Sub 'New

    ''' <summary>
    ''' Gets or sets the company.
    ''' </summary>
    ''' <value>
    ''' The company.
    ''' </value>
    Public WithEvents company As New Company
    ''' <summary>
    ''' Callers can read or replace the Public handler fields, while the Private ones can be swapped
    ''' only from inside the class. Assigning a new object to any WithEvents field detaches the
    ''' Handles-bound methods from the old object and attaches them to the new one.
    ''' </summary>
    Public WithEvents _class As New Classes
    Private WithEvents receivePaymenttoDeposit As New ReceivePaymentToDeposits
    Private WithEvents vendorType As New VendorTypes
    Private WithEvents inventorySite As New InventorySites
    Private WithEvents billingRate As New BillingRates
    Private WithEvents unitOfMeasureSet As New UnitOfMeasureSets
    Private WithEvents currency As New Currencies
    Private WithEvents dataExtDef As New DataExtDefs
    Private WithEvents vehicle As New Vehicles
    Private WithEvents priceLevel As New PriceLevels
    Private WithEvents toDo As New ToDos
    Private WithEvents shipMethod As New ShipMethods
    Private WithEvents salesRep As New SalesReps
    Private WithEvents salesTaxCode As New SalesTaxCodes
    Private WithEvents paymentMethod As New PaymentMethods
    Private WithEvents payrollItemWage As New PayrollItemWages
    Private WithEvents payrollItemNonWage As New PayrollItemNonWages
    Public WithEvents otherName As New OtherNames
    Private WithEvents customerType As New CustomerTypes
    Private WithEvents customerMsg As New CustomerMsgs
    Private WithEvents jobType As New JobTypes
    Private WithEvents terms As New Termss
    Public WithEvents employee As New Employees
    Public WithEvents account As New Accounts
    Private WithEvents template As New Templates
    Private WithEvents bill As New Bills
    Public WithEvents customer As New Customers
    Public WithEvents vendor As New Vendors
    Public WithEvents itemDiscount As New ItemDiscounts
    Public WithEvents itemFixedAsset As New ItemFixedAssets
    Public WithEvents itemGroup As New ItemGroups
    Public WithEvents itemInventoryAssembly As New ItemInventoryAssemblies
    Public WithEvents itemInventory As New ItemInventories
    Public WithEvents itemNonInventory As New ItemNonInventories
    Public WithEvents itemOtherCharge As New ItemOtherCharges
    Public WithEvents itemPayment As New ItemPayments
    Public WithEvents itemSalesTaxGroup As New ItemSalesTaxGroups
    Public WithEvents itemSalesTax As New ItemSalesTaxes
    Public WithEvents itemService As New ItemServices
    Private WithEvents itemSites As New ItemSitess
    Public WithEvents itemSubtotal As New ItemSubtotals
    Private WithEvents itemReceipt As New ItemReceipts
    Private WithEvents invoice As New Invoices
    Private WithEvents creditMemo As New CreditMemos
    Private WithEvents salesReceipt As New SalesReceipts
    Private WithEvents salesOrder As New SalesOrders
    Private WithEvents purchaseOrder As New PurchaseOrders
    Private WithEvents estimate As New Estimates
    Private WithEvents creditCardCredit As New CreditCardCredits
    Private WithEvents creditCardCharge As New CreditCardCharges
    Private WithEvents check As New Checks
    Private WithEvents receivePayment As New ReceivePayments
    Private WithEvents salesTaxPaymentCheck As New SalesTaxPaymentChecks
    Private WithEvents journalEntry As New JournalEntries
    Private WithEvents transferInventory As New TransferInventories
    Private WithEvents timeTracking As New TimeTrackings
    Private WithEvents transaction As New Transactions
    Private WithEvents transfer As New Transfers
    Private WithEvents vehicleMileage As New VehicleMileages
    Private WithEvents vendorCredit As New VendorCredits
    Private WithEvents inventoryAdjustment As New InventoryAdjustments
    Private WithEvents deposit As New Deposits
    Private WithEvents charge As New Charges
    Private WithEvents buildAssembly As New BuildAssemblies
    Private WithEvents billPaymentCreditCard As New BillPaymentCreditCards
    Private WithEvents billPaymentCheck As New BillPaymentChecks
    Private WithEvents aRRefundCreditCard As New ARRefundCreditCards
    Private WithEvents listMerger As New ListMerges
    Private WithEvents workersCompCode As New WorkersCompCodes
    ''' <summary>
    ''' gReports and gReportToRun are separate objects of different types, so events from each are
    ''' handled independently of the other.
    ''' </summary>
    Private WithEvents gReports As New Reports
    Private WithEvents gReportToRun As New Report
    ''' <summary>
    ''' Starts False, and any code holding this instance can set it directly, since it is a public
    ''' field with no setter logic.
    ''' </summary>
    Public gStopTaskSchedulerServer As Boolean = False

    ''' <summary>
    ''' Each event is declared with an explicit delegate type, so a handler must match that
    ''' delegate's signature. Raising any of these events when nothing has subscribed does nothing.
    ''' </summary>
    Public Event TableEvent As TableEventEventHandler
    Public Event TableCompleted As TableCompletedEventHandler
    Public Event TaskStartEvent As TaskStartEventEventHandler
    Public Event TaskErrorEvent As TaskErrorEventEventHandler
    Public Event TaskCompletedEvent As TaskCompletedEventEventHandler
    Public Event TaskCancelledEvent As TaskCancelledEventEventHandler
    ''' <summary>
    ''' LoadConfigFile is an event, not a method. The class only announces it, and the work happens
    ''' in whatever handler has subscribed.
    ''' </summary>
    Public Event LoadConfigFile As LoadConfigFileEventHandler
    Public Event StatusEvent_StatusEvent As StatusEvent_StatusEventEventHandler
    Public Event RecordEvent_RecordEvent As RecordEvent_RecordEventEventHandler
    Public Event CancelEvent_CancelEvent As CancelEvent_CancelEventEventHandler
    Public Event ChildTableEvent_ChildTableEvent As ChildTableEvent_ChildTableEventEventHandler
    Public Event ChildRecordEvent_ChildRecordEvent As ChildRecordEvent_ChildRecordEventEventHandler

    ''' <summary>
    ''' Initialized when the instance is constructed, so it is never Nothing unless code later
    ''' assigns Nothing to it.
    ''' </summary>
    Private AccessCodeRet As String = ""

End Class

#Region "End of Namespace"
#End Region
