''' <summary>
''' Holds the program-wide shared state and name tables as one module, so every member is reachable
''' from any code in the project without qualification and lives for the whole process. Fixed string
''' constants supply field and element names. Counters, flags and current table names are plain
''' public variables that any caller can read or overwrite, and nothing here resets them after their
''' initial values. Two lists pair request ids with request and response XML. A fixed list names the
''' customer fields, in a set order.
''' </summary>
Module GlobalVariable
    'database column header
    Public Const tFullName As String = "FullName"
    Public Const tEditSequence As String = "EditSequence"
    Public Const tIsActive As String = "IsActive"
    Public Const tListID As String = "ListID"
    Public Const tTxnID As String = "TxnID"
    Public Const tName As String = "Name"
    Public Const tSublevel As String = "Sublevel"
    Public Const tTimeCreated As String = "TimeCreated"
    Public Const tTimeModified As String = "TimeModified"
    Public Const tAltContact As String = "AltContact"
    Public Const tCompanyName As String = "CompanyName"
    Public Const tContact As String = "Contact"
    Public Const tFirstName As String = "FirstName"
    Public Const tLastName As String = "LastName"
    Public Const tMiddleName As String = "MiddleName"
    Public Const tDueDate As String = "DueDate"
    Public Const tTxnDate As String = "TxnDate"
    Public Const tShipDate As String = "ShipDate"
    Public Const tSuggestedDiscountDate As String = "SuggestedDiscountDate"
    Public Const tBirthDate As String = "BirthDate"
    Public Const tHiredDate As String = "HiredDate"
    Public Const tReleasedDate As String = "ReleasedDate"
    Public Const tParentRef As String = "ParentRef"
    Public Const tDesc As String = "Desc"
    Public Const tUnitOfMeasure As String = "UnitOfMeasure"
    Public Const tSalesTaxCodeRef As String = "SalesTaxCodeRef"
    Public Const tAccountRef As String = "AccountRef"
    Public Const tCustomerRef As String = "CustomerRef"
    Public Const tClassRef As String = "ClassRef"
    Public Const tItemRef As String = "ItemRef"
    Public Const tItemGroupRef As String = "ItemGroupRef"
    Public Const tVendorRef As String = "VendorRef"
    Public Const tTermsRef As String = "TermsRef"
    Public Const tItemSalesTaxRef As String = "ItemSalesTaxRef"
    Public Const tPayeeEntityRef As String = "PayeeEntityRef"
    Public Const tShipMethodRef As String = "ShipMethodRef"
    Public Const tPaymentMethodRef As String = "PaymentMethodRef"
    Public Const tSalesRepRef As String = "SalesRepRef"
    Public Const tTaxCodeRef As String = "TaxCodeRef"
    Public Const tItemDesc As String = "ItemDesc"
    Public Const tDiscountRate As String = "DiscountRate"
    Public Const tDiscountRatePercent As String = "DiscountRatePercent"
    Public Const tAmount As String = "Amount"
    Public Const tTotalAmount As String = "TotalAmount"
    Public Const tRatePercent As String = "RatePercent"
    Public Const tCost As String = "Cost"
    Public Const tRate As String = "Rate"
    Public Const tQuantity As String = "Quantity"
    Public Const tTxnLineID As String = "TxnLineID"
    Public Const tBillableStatus As String = "BillableStatus"
    Public Const tDataExtRet As String = "DataExtRet"
    Public Const tRefNumber As String = "RefNumber"
    Public Const tIsPending As String = "IsPending"
    Public Const tMemo As String = "Memo"
    Public Const tBillAddress As String = "BillAddress"
    Public Const tShipAddress As String = "ShipAddress"
    Public Const tLinkedTxn As String = "LinkedTxn"
    Public Const tTemplateRef As String = "TemplateRef"
    Public Const tUserData As String = "UserData"
    Public Const tAccountNumber As String = "AccountNumber"
    Public Const tAltPhone As String = "AltPhone"
    Public Const tEmail As String = "Email"
    Public Const tPhone As String = "Phone"
    Public Const tNotes As String = "Notes"
    Public Const tFax As String = "Fax"
    Public Const tSalutation As String = "Salutation"
    Public Const tBalance As String = "Balance"
    Public Const tIncludeRetElement As String = "IncludeRetElement"
    Public Const tVendorAddress As String = "VendorAddress"
    Public Const tAddr1 As String = "Addr1"
    Public Const tAddr2 As String = "Addr2"
    Public Const tAddr3 As String = "Addr3"
    Public Const tAddr4 As String = "Addr4"
    Public Const tAddr5 As String = "Addr5"
    Public Const tCity As String = "City"
    Public Const tState As String = "State"
    Public Const tPostalCode As String = "PostalCode"
    Public Const tCountry As String = "Country"
    Public Const tNote As String = "Note"
    Public Const tAPAccountRef As String = "APAccountRef"
    Public Const tExchangeRate As String = "ExchangeRate"
    Public Const tExternalGUID As String = "ExternalGUID"
    Public Const tLinkToTxnID As String = "LinkToTxnID"
    Public Const tExpenseLineAdd As String = "ExpenseLineAdd"
    Public Const tExpenseLineMod As String = "ExpenseLineMod"
    Public Const tItemLineAdd As String = "ItemLineAdd"
    Public Const tItemLineMod As String = "ItemLineMod"
    Public Const tInventorySiteRef As String = "InventorySiteRef"
    Public Const tInventorySiteLocationRef As String = "InventorySiteLocationRef"
    Public Const tSerialNumber As String = "SerialNumber"
    Public Const tLotNumber As String = "LotNumber"
    Public Const tOverrideItemAccountRef As String = "OverrideItemAccountRef"
    Public Const tLinkToTxn As String = "LinkToTxn"
    Public Const tItemGroupLineAdd As String = "ItemGroupLineAdd"
    ''' <summary>
    ''' Unlike its neighbours, this value starts with a lower-case letter, so any case-sensitive
    ''' comparison or lookup must use "requestID" exactly.
    ''' </summary>
    Public Const tRequestID As String = "requestID"
    ''' <summary>
    ''' These three status words are ordinary strings with no link to the counters below; code that
    ''' reports a status must pass them explicitly.
    ''' </summary>
    Public Const tUpdated As String = "Updated"
    Public Const tAdded As String = "Added"
    Public Const tRefreshed As String = "Refreshed"
    ''' <summary>
    ''' This is the text of Date.MinValue in year-month-day, 24-hour form, the same moment an
    ''' unassigned Date field such as gLatestDatetime holds.
    ''' </summary>
    Public Const tNullDateTime As String = "0001-01-01 00:00:00"
    ''' <summary>
    ''' The counters start at zero when the module is first loaded and only change when code assigns
    ''' them, so values carry over from one run of a task to the next unless reset.
    ''' </summary>
    Public gRowsAdded As Integer = 0
    Public gRowsUpdated As Integer = 0
    Public gRowsDeleted As Integer = 0
    ''' <summary>
    ''' The list is created when the module is initialised, so it is empty rather than Nothing until
    ''' something adds to it or replaces it.
    ''' </summary>
    Public gTaskReportList As New List(Of String)


    ''' <summary>
    ''' Each action has two separate fields, e.g. gRecordAdded and gRecordAddCount, both starting at
    ''' zero; neither is derived from the other here, so each must be updated on its own.
    ''' </summary>
    Public gRecordAdded As Integer = 0
    Public gRecordAddCount As Integer = 0
    Public gRecordUpdated As Integer = 0
    Public gRecordUpdateCount As Integer = 0
    Public gRecordDeleted As Integer = 0
    Public gRecordDeleteCount As Integer = 0
    Public gRecordRefreshed As Integer = 0
    Public gRecordRefreshCount As Integer = 0

    Public gRecordToSendTotal As Integer = 0

    ''' <summary>
    ''' With no initializer, this holds Date.MinValue, 0001-01-01 00:00:00, until assigned.
    ''' </summary>
    Public gLatestDatetime As Date
    ''' <summary>
    ''' Starting as an empty string rather than Nothing, string methods can be called on these
    ''' without a null check.
    ''' </summary>
    Public gCurrentTableNameDB As String = ""
    Public gCurrentTableNameQB As String = ""

    ''' <summary>
    ''' This flag alone defaults to True; the task operation flags below all start False.
    ''' </summary>
    Public gRefreshDatabase As Boolean = True
    Public gTaskOperationResponse As Boolean = False
    Public gTaskOperationRefreshWhileUpdating As Boolean = False
    Public gTaskOperationPopulateWhileUpdating As Boolean = False
    Public gTaskOperationPopulateWhileRefreshing As Boolean = False

    ''' <summary>
    ''' Each entry stores the request id in Item1 and the XML in Item2; a Tuple cannot be changed in
    ''' place, so updating an entry means replacing it in the list.
    ''' </summary>
    Public gRequestXmlList As New List(Of Tuple(Of String, String)) 'request id, request xml
    ''' <summary>
    ''' Kept apart from the request list, a response is tied to its request only by an equal id in
    ''' Item1, so ids should match exactly between the two lists.
    ''' </summary>
    Public gResponseXmlList As New List(Of Tuple(Of String, String)) 'request id, response xml

#Region "QuickBooksFields"

    ''' <summary>
    ''' Holds 81 names in the order written, so index positions are stable. Address parts join the
    ''' address name and the part with an underscore, e.g. tBillAddress and tAddr1 give
    ''' "BillAddress_Addr1". References appear as a name plus "_FullName", e.g. "Terms_FullName".
    ''' The list is public and mutable, so any code can add to or reorder it at run time.
    ''' </summary>
    Public QuickBooksFieldsCustomer As New List(Of String) From {
    "Name",
    "IsActive",
    "Class",
    "ParentName",
    "CompanyName",
    "Salutation",
    "FirstName",
    "MiddleName",
    "LastName",
    "JobTitle",
    "BillAddress_Addr1",
    "BillAddress_Addr2",
    "BillAddress_Addr3",
    "BillAddress_Addr4",
    "BillAddress_Addr5",
    "BillAddress_City",
    "BillAddress_State",
    "BillAddress_PostalCode",
    "BillAddress_Country",
    "BillAddress_Note",
    "ShipAddress_Addr1",
    "ShipAddress_Addr2",
    "ShipAddress_Addr3",
    "ShipAddress_Addr4",
    "ShipAddress_Addr5",
    "ShipAddress_City",
    "ShipAddress_State",
    "ShipAddress_PostalCode",
    "ShipAddress_Country",
    "ShipAddress_Note",
    "Phone",
    "AltPhone",
    "Fax",
    "Email",
    "Cc",
    "Contact",
    "AltContact",
    "CustomerType_FullName",
    "Terms_FullName",
    "SalesRep_FullName",
    "Balance",
    "OpenBalanceDate",
    "SalesTaxCode_FullName",
    "ItemSalesTax_FullName",
    "SalesTaxCountry",
    "ResaleNumber",
    "AccountNumber",
    "CreditLimit",
    "PreferredPaymentMethod_FullName",
    "CreditCardNumber",
    "ExpirationMonth",
    "ExpirationYear",
    "NameOnCard",
    "CreditCardAddress",
    "CreditCardPostalCode",
    "JobStatus",
    "JobStartDate",
    "JobProjectedEndDate",
    "JobEndDate",
    "JobDesc",
    "JobType_FullName",
    "Notes",
    "PriceLevel_FullName",
    "TaxRegistrationNumber",
    "Currency_FullName",
    "PreferredDeliveryMethod",
    "CustomField1",
    "CustomField2",
    "CustomField3",
    "CustomField4",
    "CustomField5",
    "CustomField6",
    "CustomField7",
    "CustomField8",
    "CustomField9",
    "CustomField10",
    "CustomField11",
    "CustomField12",
    "CustomField13",
    "CustomField14",
    "CustomField15"
}

#End Region
End Module
