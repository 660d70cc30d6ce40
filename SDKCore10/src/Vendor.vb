Imports Enumerations
Imports SDKDB10.Functions

''' <summary>
''' One supplier record, held entirely as strings. It is loaded from a database row, checked,
''' and then written as the body of an add or a modify request into the shared gXmlBuilder.
''' Throughout, an empty string means "not supplied", and the build methods leave that element
''' out.
''' </summary>
Public Class Vendor
    ''Aggregates
    Public additionalContactList As New List(Of AdditionalContact)
    ''' <summary>
    ''' Child records written inside the vendor body. The build methods write each list wherever
    ''' that kind of item belongs in the element sequence, not all at the end.
    ''' </summary>
    Public AdditionalNotesRetList As New List(Of AdditionalNotesRet)
    Public contactsRetList As New List(Of ContactsRet)
    ''' <summary>
    ''' The build methods write these entries only while the list holds at most 3 items. With 4
    ''' or more, none of them are written.
    ''' </summary>
    Public prefillAccountRetList As New List(Of PrefillAccountRet)
    ''Fields
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' EditSequence and ListID are the two fields CheckBeforeSend_ModRq refuses to pass when empty.
    ''' Both are written at the very start of the modify body and are not written by BuildXml_AddRq,
    ''' so a record loaded for an add can carry values in them without changing the add request.
    ''' </summary>
    Public EditSequence As String = ""
    ''' <summary>
    ''' Name is the single scalar field CheckBeforeSend_AddRq rejects when empty. In both bodies it
    ''' is the first vendor element after the identifiers. The build methods do not test it again,
    ''' so an empty Name just drops the element. A value of one space is not "", so it passes the
    ''' check and is written.
    ''' </summary>
    Public Name As String = ""
    ''' <summary>
    ''' IsActive and the other Is... fields are passed through QBFormatBoolean when they are
    ''' written. The text held here is whatever the database value converted to in SetDataFromDB,
    ''' for example "True" from a bit column, not the final request text.
    ''' </summary>
    Public IsActive As String = ""
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    ''' <summary>
    ''' The ten VendorAddress_ fields together make up one VendorAddress aggregate. Filling in any
    ''' one of them, even just the Note, causes the aggregate to be written holding that part alone.
    ''' </summary>
    Public VendorAddress_Addr1 As String = ""
    Public VendorAddress_Addr2 As String = ""
    Public VendorAddress_Addr3 As String = ""
    Public VendorAddress_Addr4 As String = ""
    Public VendorAddress_Addr5 As String = ""
    Public VendorAddress_City As String = ""
    Public VendorAddress_State As String = ""
    Public VendorAddress_PostalCode As String = ""
    Public VendorAddress_Country As String = ""
    Public VendorAddress_Note As String = ""
    ''' <summary>
    ''' Phone, AltPhone, Fax, Email, Cc, Contact and AltContact are written as plain text, unchanged
    ''' and in that order, directly after the two address aggregates in both bodies.
    ''' </summary>
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Cc As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    Public NameOnCheck As String = ""
    Public Notes As String = ""
    Public AccountNumber As String = ""
    ''' <summary>
    ''' Each ..._ListID and ..._FullName pair describes one reference. When both are filled, the
    ''' build methods send the ListID and drop the FullName, so a FullName only reaches the request
    ''' once the matching ListID is empty.
    ''' </summary>
    Public VendorTypeRef_ListID As String = ""
    Public VendorTypeRef_FullName As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    ''' <summary>
    ''' CreditLimit makes a round trip: SetDataFromDB turns the column value into text, and the
    ''' build methods turn that text back into a Decimal. Both steps use the current culture, so a
    ''' value such as 1500.75 that is loaded and built on the same machine comes back as the same
    ''' number.
    ''' </summary>
    Public CreditLimit As String = ""
    Public VendorTaxIdent As String = ""
    Public IsVendorEligibleFor1099 As String = ""
    ''' <summary>
    ''' Held as text like CreditLimit. A column value of 250.5 becomes "250.5" here and is parsed
    ''' back to 250.5 before QBFormatDecimalTotal formats it for the OpenBalance element of the add
    ''' body.
    ''' </summary>
    Public Balance As String = ""
    ''' <summary>
    ''' A date column becomes text in the current culture's date format when SetDataFromDB loads it.
    ''' QBFormatDateTime therefore receives that text, not a DateTime value. Like Balance, this
    ''' field is written only in the add body.
    ''' </summary>
    Public OpenBalanceDate As String = ""
    ''' <summary>
    ''' The currency reference is written last in both bodies, after the prefill accounts. It
    ''' follows the same ListID-over-FullName rule as the other references.
    ''' </summary>
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public BillingRateRef_ListID As String = ""
    Public BillingRateRef_FullName As String = ""
    ''' <summary>
    ''' When gQBAU, gQBCA or gQBUK is set, these regional fields are written in this order:
    ''' SalesTaxCodeRef, SalesTaxCountry, IsSalesTaxAgency, SalesTaxReturnRef,
    ''' TaxRegistrationNumber, ReportingPeriod, IsTaxTrackedOnPurchases, TaxOnPurchasesAccountRef,
    ''' IsTaxTrackedOnSales, IsTaxOnTax. When none of those flags is set, none of them appear in
    ''' either request.
    ''' </summary>
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public SalesTaxCountry As String = ""
    Public IsSalesTaxAgency As String = ""
    Public SalesTaxReturnRef_ListID As String = ""
    Public SalesTaxReturnRef_FullName As String = ""
    Public TaxRegistrationNumber As String = ""
    Public ReportingPeriod As String = ""
    Public IsTaxTrackedOnPurchases As String = ""
    Public TaxOnPurchasesAccountRef_ListID As String = ""
    Public TaxOnPurchasesAccountRef_FullName As String = ""
    Public IsTaxTrackedOnSales As String = ""
    Public TaxOnSalesAccountRef_ListID As String = ""
    Public TaxOnSalesAccountRef_FullName As String = ""
    Public IsTaxOnTax As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public IsTaxAgency As String = ""
    Public JobTitle As String = ""
    ''' <summary>
    ''' The ten ShipAddress_ fields form the ShipAddress aggregate. It is written right after
    ''' VendorAddress and follows the same rule: one non-empty part is enough to open the aggregate,
    ''' and that part is then written alone inside it.
    ''' </summary>
    Public ShipAddress_Addr1 As String = ""
    Public ShipAddress_Addr2 As String = ""
    Public ShipAddress_Addr3 As String = ""
    Public ShipAddress_Addr4 As String = ""
    Public ShipAddress_Addr5 As String = ""
    Public ShipAddress_City As String = ""
    Public ShipAddress_State As String = ""
    Public ShipAddress_PostalCode As String = ""
    Public ShipAddress_Country As String = ""
    Public ShipAddress_Note As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Not sent in any request. SetDataFromDB stores it lowercased, so comparisons against it
    ''' should use lowercase text.
    ''' </summary>
    Public Operation As String = "" 'Extra
    'Prints fields values Debug/Error
    Public Sub PrintFieldsValues()
        ' Builds one line that holds every scalar field, followed by Operation, in declaration
        ' order as "Label: value." pairs. Empty fields still appear, for example "Mobile: . Pager:
        ' .", so a missing value shows in the log. The child lists and their counts are not part
        ' of the text.
        Dim text As String = $"ListID: {ListID}. TimeCreated: {TimeCreated}. TimeModified: {TimeModified}. EditSequence: {EditSequence}. Name: {Name}. IsActive: {IsActive}. CompanyName: {CompanyName}. Salutation: {Salutation}. FirstName: {FirstName}. MiddleName: {MiddleName}. LastName: {LastName}. VendorAddress_Addr1: {VendorAddress_Addr1}. VendorAddress_Addr2: {VendorAddress_Addr2}. VendorAddress_Addr3: {VendorAddress_Addr3}. VendorAddress_Addr4: {VendorAddress_Addr4}. VendorAddress_Addr5: {VendorAddress_Addr5}. VendorAddress_City: {VendorAddress_City}. VendorAddress_State: {VendorAddress_State}. VendorAddress_PostalCode: {VendorAddress_PostalCode}. VendorAddress_Country: {VendorAddress_Country}. VendorAddress_Note: {VendorAddress_Note}. Phone: {Phone}. Mobile: {Mobile}. Pager: {Pager}. AltPhone: {AltPhone}. Fax: {Fax}. Email: {Email}. Cc: {Cc}. Contact: {Contact}. AltContact: {AltContact}. NameOnCheck: {NameOnCheck}. Notes: {Notes}. AccountNumber: {AccountNumber}. VendorTypeRef_ListID: {VendorTypeRef_ListID}. VendorTypeRef_FullName: {VendorTypeRef_FullName}. TermsRef_ListID: {TermsRef_ListID}. TermsRef_FullName: {TermsRef_FullName}. CreditLimit: {CreditLimit}. VendorTaxIdent: {VendorTaxIdent}. IsVendorEligibleFor1099: {IsVendorEligibleFor1099}. Balance: {Balance}. OpenBalanceDate: {OpenBalanceDate}. CurrencyRef_ListID: {CurrencyRef_ListID}. CurrencyRef_FullName: {CurrencyRef_FullName}. BillingRateRef_ListID: {BillingRateRef_ListID}. BillingRateRef_FullName: {BillingRateRef_FullName}. SalesTaxCodeRef_ListID: {SalesTaxCodeRef_ListID}. SalesTaxCodeRef_FullName: {SalesTaxCodeRef_FullName}. SalesTaxCountry: {SalesTaxCountry}. IsSalesTaxAgency: {IsSalesTaxAgency}. SalesTaxReturnRef_ListID: {SalesTaxReturnRef_ListID}. SalesTaxReturnRef_FullName: {SalesTaxReturnRef_FullName}. TaxRegistrationNumber: {TaxRegistrationNumber}. ReportingPeriod: {ReportingPeriod}. IsTaxTrackedOnPurchases: {IsTaxTrackedOnPurchases}. TaxOnPurchasesAccountRef_ListID: {TaxOnPurchasesAccountRef_ListID}. TaxOnPurchasesAccountRef_FullName: {TaxOnPurchasesAccountRef_FullName}. IsTaxTrackedOnSales: {IsTaxTrackedOnSales}. TaxOnSalesAccountRef_ListID: {TaxOnSalesAccountRef_ListID}. TaxOnSalesAccountRef_FullName: {TaxOnSalesAccountRef_FullName}. IsTaxOnTax: {IsTaxOnTax}. ClassRef_ListID: {ClassRef_ListID}. ClassRef_FullName: {ClassRef_FullName}. IsTaxAgency: {IsTaxAgency}. JobTitle: {JobTitle}. ShipAddress_Addr1: {ShipAddress_Addr1}. ShipAddress_Addr2: {ShipAddress_Addr2}. ShipAddress_Addr3: {ShipAddress_Addr3}. ShipAddress_Addr4: {ShipAddress_Addr4}. ShipAddress_Addr5: {ShipAddress_Addr5}. ShipAddress_City: {ShipAddress_City}. ShipAddress_State: {ShipAddress_State}. ShipAddress_PostalCode: {ShipAddress_PostalCode}. ShipAddress_Country: {ShipAddress_Country}. ShipAddress_Note: {ShipAddress_Note}. CustomField1: {CustomField1}. CustomField2: {CustomField2}. CustomField3: {CustomField3}. CustomField4: {CustomField4}. CustomField5: {CustomField5}. CustomField6: {CustomField6}. CustomField7: {CustomField7}. CustomField8: {CustomField8}. CustomField9: {CustomField9}. CustomField10: {CustomField10}. CustomField11: {CustomField11}. CustomField12: {CustomField12}. CustomField13: {CustomField13}. CustomField14: {CustomField14}. CustomField15: {CustomField15}. ExternalGUID: {ExternalGUID}. UserData: {UserData}. Operation: {Operation}"
        ' The line goes out at the information level under gMyName. This method only reads fields
        ' and does not touch gXmlBuilder, so it can be called before or after a check or a build
        ' without changing the request.
        glog.LogEntry(gInfo, text, gMyName, False)
    End Sub
    'SetDataFromDB
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' The columns are read one after another inside one Try. The first failing read, such as a
        ' column missing from the row, stops the rest. If Fax failed, the fields read before it
        ' hold the new row, while Fax, Email and every later field keep their previous values, or
        ' "" on a fresh object.
        Try
            'DB Fields
            '[ListID],[TimeCreated],[TimeModified],[EditSequence],[Name],[IsActive],[CompanyName],[Salutation],[FirstName],[MiddleName],[LastName],[VendorAddress_Addr1],[VendorAddress_Addr2],[VendorAddress_Addr3],[VendorAddress_Addr4],[VendorAddress_Addr5],[VendorAddress_City],[VendorAddress_State],[VendorAddress_PostalCode],[VendorAddress_Country],[VendorAddress_Note],[Phone],[Mobile],[Pager],[AltPhone],[Fax],[Email],[Cc],[Contact],[AltContact],[NameOnCheck],[Notes],[AccountNumber],[VendorTypeRef_ListID],[VendorTypeRef_FullName],[TermsRef_ListID],[TermsRef_FullName],[CreditLimit],[VendorTaxIdent],[IsVendorEligibleFor1099],[Balance],[OpenBalanceDate],[CurrencyRef_ListID],[CurrencyRef_FullName],[BillingRateRef_ListID],[BillingRateRef_FullName],[SalesTaxCodeRef_ListID],[SalesTaxCodeRef_FullName],[SalesTaxCountry],[IsSalesTaxAgency],[SalesTaxReturnRef_ListID],[SalesTaxReturnRef_FullName],[TaxRegistrationNumber],[ReportingPeriod],[IsTaxTrackedOnPurchases],[TaxOnPurchasesAccountRef_ListID],[TaxOnPurchasesAccountRef_FullName],[IsTaxTrackedOnSales],[TaxOnSalesAccountRef_ListID],[TaxOnSalesAccountRef_FullName],[IsTaxOnTax],[ClassRef_ListID],[ClassRef_FullName],[IsTaxAgency],[JobTitle],[ShipAddress_Addr1],[ShipAddress_Addr2],[ShipAddress_Addr3],[ShipAddress_Addr4],[ShipAddress_Addr5],[ShipAddress_City],[ShipAddress_State],[ShipAddress_PostalCode],[ShipAddress_Country],[ShipAddress_Note],[CustomField1],[CustomField2],[CustomField3],[CustomField4],[CustomField5],[CustomField6],[CustomField7],[CustomField8],[CustomField9],[CustomField10],[CustomField11],[CustomField12],[CustomField13],[CustomField14],[CustomField15],[ExternalGUID],[UserData],[Operation]

            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after ListID is read, so that errors logged later in this method and
            ' in the other methods name this record. If reading ListID itself fails, the value
            ' left over from the previous record is what gets logged.
            gIDKEYUpdating = ListID
            ' Every read follows one pattern: DBNull becomes "", and any other value is assigned
            ' to a String field from a late-bound Object. That relies on Option Strict Off and
            ' VB's implicit conversion, so a number 42 becomes "42" and a bit value becomes "True"
            ' or "False". A database null and an empty string both end up meaning "not supplied".
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            ' The value is taken as it is, with no trimming. Leading and trailing spaces reach the
            ' request unchanged, and a name of spaces only is not treated as empty by
            ' CheckBeforeSend_AddRq.
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("CompanyName")) Then CompanyName = "" Else CompanyName = dr("CompanyName")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("VendorAddress_Addr1")) Then VendorAddress_Addr1 = "" Else VendorAddress_Addr1 = dr("VendorAddress_Addr1")
            If IsDBNull(dr("VendorAddress_Addr2")) Then VendorAddress_Addr2 = "" Else VendorAddress_Addr2 = dr("VendorAddress_Addr2")
            If IsDBNull(dr("VendorAddress_Addr3")) Then VendorAddress_Addr3 = "" Else VendorAddress_Addr3 = dr("VendorAddress_Addr3")
            If IsDBNull(dr("VendorAddress_Addr4")) Then VendorAddress_Addr4 = "" Else VendorAddress_Addr4 = dr("VendorAddress_Addr4")
            If IsDBNull(dr("VendorAddress_Addr5")) Then VendorAddress_Addr5 = "" Else VendorAddress_Addr5 = dr("VendorAddress_Addr5")
            If IsDBNull(dr("VendorAddress_City")) Then VendorAddress_City = "" Else VendorAddress_City = dr("VendorAddress_City")
            If IsDBNull(dr("VendorAddress_State")) Then VendorAddress_State = "" Else VendorAddress_State = dr("VendorAddress_State")
            If IsDBNull(dr("VendorAddress_PostalCode")) Then VendorAddress_PostalCode = "" Else VendorAddress_PostalCode = dr("VendorAddress_PostalCode")
            If IsDBNull(dr("VendorAddress_Country")) Then VendorAddress_Country = "" Else VendorAddress_Country = dr("VendorAddress_Country")
            If IsDBNull(dr("VendorAddress_Note")) Then VendorAddress_Note = "" Else VendorAddress_Note = dr("VendorAddress_Note")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("Cc")) Then Cc = "" Else Cc = dr("Cc")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("AltContact")) Then AltContact = "" Else AltContact = dr("AltContact")
            If IsDBNull(dr("NameOnCheck")) Then NameOnCheck = "" Else NameOnCheck = dr("NameOnCheck")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("VendorTypeRef_ListID")) Then VendorTypeRef_ListID = "" Else VendorTypeRef_ListID = dr("VendorTypeRef_ListID")
            If IsDBNull(dr("VendorTypeRef_FullName")) Then VendorTypeRef_FullName = "" Else VendorTypeRef_FullName = dr("VendorTypeRef_FullName")
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            ' A numeric column arrives boxed and is converted to text here with the current
            ' culture. Under a culture whose decimal separator is a comma, 1500.75 becomes
            ' "1500,75". That text parses back correctly only if the build runs under the same
            ' culture.
            If IsDBNull(dr("CreditLimit")) Then CreditLimit = "" Else CreditLimit = dr("CreditLimit")
            If IsDBNull(dr("VendorTaxIdent")) Then VendorTaxIdent = "" Else VendorTaxIdent = dr("VendorTaxIdent")
            If IsDBNull(dr("IsVendorEligibleFor1099")) Then IsVendorEligibleFor1099 = "" Else IsVendorEligibleFor1099 = dr("IsVendorEligibleFor1099")
            If IsDBNull(dr("Balance")) Then Balance = "" Else Balance = dr("Balance")
            ' A date column becomes text in the current culture's date format at this point,
            ' including a time part if the converted value carries one. BuildXml_AddRq hands that
            ' text to QBFormatDateTime and skips the element when the result is "".
            If IsDBNull(dr("OpenBalanceDate")) Then OpenBalanceDate = "" Else OpenBalanceDate = dr("OpenBalanceDate")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("BillingRateRef_ListID")) Then BillingRateRef_ListID = "" Else BillingRateRef_ListID = dr("BillingRateRef_ListID")
            If IsDBNull(dr("BillingRateRef_FullName")) Then BillingRateRef_FullName = "" Else BillingRateRef_FullName = dr("BillingRateRef_FullName")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("SalesTaxCountry")) Then SalesTaxCountry = "" Else SalesTaxCountry = dr("SalesTaxCountry")
            If IsDBNull(dr("IsSalesTaxAgency")) Then IsSalesTaxAgency = "" Else IsSalesTaxAgency = dr("IsSalesTaxAgency")
            If IsDBNull(dr("SalesTaxReturnRef_ListID")) Then SalesTaxReturnRef_ListID = "" Else SalesTaxReturnRef_ListID = dr("SalesTaxReturnRef_ListID")
            If IsDBNull(dr("SalesTaxReturnRef_FullName")) Then SalesTaxReturnRef_FullName = "" Else SalesTaxReturnRef_FullName = dr("SalesTaxReturnRef_FullName")
            If IsDBNull(dr("TaxRegistrationNumber")) Then TaxRegistrationNumber = "" Else TaxRegistrationNumber = dr("TaxRegistrationNumber")
            If IsDBNull(dr("ReportingPeriod")) Then ReportingPeriod = "" Else ReportingPeriod = dr("ReportingPeriod")
            If IsDBNull(dr("IsTaxTrackedOnPurchases")) Then IsTaxTrackedOnPurchases = "" Else IsTaxTrackedOnPurchases = dr("IsTaxTrackedOnPurchases")
            If IsDBNull(dr("IsTaxAgency")) Then IsTaxAgency = "" Else IsTaxAgency = dr("IsTaxAgency")
            If IsDBNull(dr("TaxOnPurchasesAccountRef_ListID")) Then TaxOnPurchasesAccountRef_ListID = "" Else TaxOnPurchasesAccountRef_ListID = dr("TaxOnPurchasesAccountRef_ListID")
            If IsDBNull(dr("TaxOnPurchasesAccountRef_FullName")) Then TaxOnPurchasesAccountRef_FullName = "" Else TaxOnPurchasesAccountRef_FullName = dr("TaxOnPurchasesAccountRef_FullName")
            If IsDBNull(dr("IsTaxTrackedOnSales")) Then IsTaxTrackedOnSales = "" Else IsTaxTrackedOnSales = dr("IsTaxTrackedOnSales")
            If IsDBNull(dr("TaxOnSalesAccountRef_ListID")) Then TaxOnSalesAccountRef_ListID = "" Else TaxOnSalesAccountRef_ListID = dr("TaxOnSalesAccountRef_ListID")
            If IsDBNull(dr("TaxOnSalesAccountRef_FullName")) Then TaxOnSalesAccountRef_FullName = "" Else TaxOnSalesAccountRef_FullName = dr("TaxOnSalesAccountRef_FullName")
            If IsDBNull(dr("IsTaxOnTax")) Then IsTaxOnTax = "" Else IsTaxOnTax = dr("IsTaxOnTax")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("JobTitle")) Then JobTitle = "" Else JobTitle = dr("JobTitle")
            If IsDBNull(dr("ShipAddress_Addr1")) Then ShipAddress_Addr1 = "" Else ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            If IsDBNull(dr("ShipAddress_Addr2")) Then ShipAddress_Addr2 = "" Else ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            If IsDBNull(dr("ShipAddress_Addr3")) Then ShipAddress_Addr3 = "" Else ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            If IsDBNull(dr("ShipAddress_Addr4")) Then ShipAddress_Addr4 = "" Else ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            If IsDBNull(dr("ShipAddress_Addr5")) Then ShipAddress_Addr5 = "" Else ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            If IsDBNull(dr("ShipAddress_City")) Then ShipAddress_City = "" Else ShipAddress_City = dr("ShipAddress_City")
            If IsDBNull(dr("ShipAddress_State")) Then ShipAddress_State = "" Else ShipAddress_State = dr("ShipAddress_State")
            If IsDBNull(dr("ShipAddress_PostalCode")) Then ShipAddress_PostalCode = "" Else ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            If IsDBNull(dr("ShipAddress_Country")) Then ShipAddress_Country = "" Else ShipAddress_Country = dr("ShipAddress_Country")
            If IsDBNull(dr("ShipAddress_Note")) Then ShipAddress_Note = "" Else ShipAddress_Note = dr("ShipAddress_Note")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased here so that callers can branch on values such as "add" without
            ' caring about case.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The failure is logged and recorded but not rethrown. The caller gets no signal
            ' and carries on with a partly loaded object.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Vendor: " & gIDKEYUpdating, gMyName, False)
            ' The failure is logged first and then recorded through NewError, both with the same
            ' key. The class and method names passed as text let entries from this method be told
            ' apart from those raised by the check and build methods.
            NewError("Vendor", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    'CheckBeforeSend_AddRq
    Public Function CheckBeforeSend_AddRq() As String
        Try
            ' Messages are appended with no separator between them. With an empty Name and 10
            ' additional contacts, the result is "To add a vendor record, you need to enter a
            ' name.You can only link up 8 AdditionalContact. You are linking 10."
            Dim errText As String = ""
            ' Name is the only field this method requires. Every other field is optional and
            ' is simply left out of the request when empty.
            If Name = "" Then errText &= "To add a vendor record, you need to enter a name."
            ' Matches the limit in the build methods, which write the additional contacts only
            ' while there are at most 8. Without this check, a 9th contact would make them all
            ' disappear from the request with no warning.
            If Me.additionalContactList.Count > 8 Then errText &= "You can only link up 8 AdditionalContact. You are linking " & Me.additionalContactList.Count.ToString & "."
            ' An empty result means the add check passed. Unlike the modify check, this one does
            ' not visit contactsRetList, AdditionalNotesRetList or prefillAccountRetList, and it
            ' does not check the prefill limit of 3.
            Return errText
        Catch ex As Exception
            ' Within this class, only SetDataFromDB sets gIDKEYUpdating. The key logged here is
            ' therefore the ListID of the last record loaded through it, which is an empty key
            ' when that record had no ListID.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' An exception becomes the returned error text, so callers that test for a
            ' non-empty result treat it as a failed check.
            Return ex.Message
        End Try
    End Function
    'CheckBeforeSend_ModRq
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errText As String = ""
            ' The two identifier checks run independently. With both fields empty, the result
            ' holds both messages back to back: "...valid ListID.To update a vendor record, you
            ' have to provide a valid EditSequence."
            If Me.ListID = "" Then errText &= "To update a vendor record, you have to provide a valid ListID."
            ' Only emptiness is tested here. Any non-empty text passes, whatever its form.
            If Me.EditSequence = "" Then errText &= "To update a vendor record, you have to provide a valid EditSequence."
            ' The same limit of 8 as the add check, which matches the build methods writing
            ' additional contacts only while the count is below 9. With 8 contacts nothing is
            ' added here. With 9, the message reads "...You are linking 9."
            If Me.additionalContactList.Count > 8 Then errText &= "You can only link up 8 AdditionalContact. You are linking " & Me.additionalContactList.Count.ToString & "."
            ' Each contact receives the text gathered so far, so its own messages can follow
            ' the vendor's.
            For Each dr As ContactsRet In Me.contactsRetList
                dr.CheckBeforeSend_ModRq(errText)
            Next
            ' An empty string means the vendor passed these checks. Any non-empty value is the
            ' joined message text and should stop the request from being built.
            Return errText
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    'BuildXml_AddRq
    Public Function BuildXml_AddRq() As String
        ' Writes the add body in a fixed element order: Name, IsActive, ClassRef, the name fields,
        ' JobTitle, the two addresses, the phone and contact fields, the contact lists,
        ' NameOnCheck, AccountNumber, Notes, the notes list, the references and amounts,
        ' ExternalGUID, the regional block, the prefill accounts and CurrencyRef. The child lists
        ' are written where their items belong in that order.
        Try
            ' Every element below goes into the shared builder. The caller has to open the
            ' enclosing request aggregate before calling this method and close it afterwards.
            With gXmlBuilder
                ' Name is not required here. Leaving out CheckBeforeSend_AddRq lets an add body go
                ' out without a Name element.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' For every reference aggregate in this method, ListID wins. FullName is
                ' written only when ListID is empty. For example, ListID "80000001-1234"
                ' together with FullName "Retail" sends only the ListID. The aggregate is
                ' opened only when at least one of the two is set, so an empty ClassRef is
                ' never written.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    ' Throughout this class, OpenAggregateOnly is called with the aggregate name
                    ' and three empty strings. Each call is paired with EndAggregate under the
                    ' same name inside the same If block.
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' The address aggregate is opened only when at least one part is non-empty, so
                ' no empty VendorAddress element is written. Inside it, each part is written
                ' only when set, in the fixed order Addr1 to Addr5, City, State, PostalCode,
                ' Country, Note.
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or _
                VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" Or _
                VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or _
                VendorAddress_State <> "" Then
                    ' Example: with only VendorAddress_City set to "Leeds", the condition is true
                    ' and the aggregate holds a single City element. No empty Addr1 to Addr5
                    ' elements are written.
                    .OpenAggregateOnly("VendorAddress", "", "", "")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
                End If
                ' Same rule as the vendor address. The aggregate is opened only when some ship
                ' address part is set.
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or _
                ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or _
                ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or _
                ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                    ' Example: ShipAddress_Addr1 "Dock 4" and ShipAddress_PostalCode "12345"
                    ' produce a ShipAddress with Addr1 and then PostalCode. The parts in between
                    ' are skipped.
                    .OpenAggregateOnly("ShipAddress", "", "", "")
                    If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                    If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                    If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                    If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                    If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                    If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                    If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                    If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                    If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                    If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                    .EndAggregate("ShipAddress")
                End If
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' Contacts are written only when there are at most 8. With 9 or more, none are
                ' written, and only CheckBeforeSend_AddRq reports it.
                If Me.additionalContactList.Count < 9
                    ' Each additional contact writes its own elements into the same shared
                    ' builder, in list order, directly after AltContact.
                    For Each dr As AdditionalContact In additionalContactList
                        dr.BuildXml_AddRq()
                    Next
                End If
                ' Unlike the additional contacts, this list has no count limit here.
                For Each dr As ContactsRet In contactsRetList
                    ' The existing contacts follow the additional contacts in list order and are
                    ' written with their add form in this body.
                    dr.BuildXml_AddRq()
                Next
                ' These three come after the contact lists and before the notes lists to keep
                ' the request order.
                If NameOnCheck <> "" Then .CreateElement("NameOnCheck", NameOnCheck)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' The additional notes are written after the Notes element, in list order.
                For Each dr As AdditionalNotesRet In AdditionalNotesRetList
                    dr.BuildXml_AddRq()
                Next
                ' Example: VendorTypeRef_ListID "" and VendorTypeRef_FullName "Supplies" open the
                ' aggregate and write only FullName "Supplies". With both empty, no VendorTypeRef
                ' appears.
                If VendorTypeRef_ListID <> "" Or VendorTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorTypeRef", "", "", "")
                    If VendorTypeRef_ListID <> "" Then .CreateElement("ListID", VendorTypeRef_ListID)
                    If VendorTypeRef_FullName <> "" And VendorTypeRef_ListID = "" Then .CreateElement("FullName", VendorTypeRef_FullName)
                    .EndAggregate("VendorTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' Decimal.Parse uses the current culture. So "1,500.00" parses on a US-style
                ' system, while text such as "n/a" throws a FormatException. That exception
                ' ends the build and comes back as the returned message.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                ' VendorTaxIdent is sent as stored text, with no formatting, in both bodies.
                If VendorTaxIdent <> "" Then .CreateElement("VendorTaxIdent", VendorTaxIdent)
                ' Sent only when none of the UK, Canada or Australia flags is set. For those
                ' regions the element is left out even when the field has a value.
                If Not gQBUK And Not gQBCA And Not gQBAU
                    If IsVendorEligibleFor1099 <> "" Then .CreateElement("IsVendorEligibleFor1099", .QBFormatBoolean(IsVendorEligibleFor1099))
                End If
                ' The stored Balance goes out under the element name OpenBalance. It is sent
                ' only on add, because the modify body has no balance element. Text that does
                ' not parse throws, just as with CreditLimit.
                If Balance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimalTotal(Decimal.Parse(Balance)))
                If OpenBalanceDate <> "" Then
                    ' Only written when the date formats to a non-empty value. A date that
                    ' cannot be formatted is left out quietly instead of ending the build.
                    If .QBFormatDateTime(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDateTime(OpenBalanceDate))
                End If
                ' BillingRateRef follows OpenBalanceDate in the add body. In the modify body it
                ' comes straight after the 1099 flag.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" And BillingRateRef_ListID = "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                ' Only the add request carries ExternalGUID. The modify body never sends it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' This regional sales-tax block is written only for Australia, Canada or the
                ' UK. In other regions all of these fields are ignored even when filled in.
                ' Inside the block, the element order is fixed just like the rest of the body.
                If gQBAU Or gQBCA Or gQBUK
                    ' Each regional reference is opened only when its ListID or FullName is set.
                    ' An empty SalesTaxCodeRef therefore adds nothing, even for Australia, Canada
                    ' or the UK.
                    If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                        .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                        If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                        If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" _
                            Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                        .EndAggregate("SalesTaxCodeRef")
                    End If
                    ' SalesTaxCountry, TaxRegistrationNumber and ReportingPeriod are written as
                    ' stored text, with no conversion.
                    If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                    If IsSalesTaxAgency <> "" Then .CreateElement("IsSalesTaxAgency", .QBFormatBoolean(IsSalesTaxAgency))
                    If SalesTaxReturnRef_ListID <> "" Or SalesTaxReturnRef_FullName <> "" Then
                        .OpenAggregateOnly("SalesTaxReturnRef", "", "", "")
                        If SalesTaxReturnRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnRef_ListID)
                        If SalesTaxReturnRef_FullName <> "" And SalesTaxReturnRef_ListID = "" _
                            Then .CreateElement("FullName", SalesTaxReturnRef_FullName)
                        .EndAggregate("SalesTaxReturnRef")
                    End If
                    If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                    If ReportingPeriod <> "" Then .CreateElement("ReportingPeriod", ReportingPeriod)
                    If IsTaxTrackedOnPurchases <> "" Then .CreateElement("IsTaxTrackedOnPurchases", .QBFormatBoolean(IsTaxTrackedOnPurchases))
                    If TaxOnPurchasesAccountRef_ListID <> "" Or TaxOnPurchasesAccountRef_FullName <> "" Then
                        .OpenAggregateOnly("TaxOnPurchasesAccountRef", "", "", "")
                        If TaxOnPurchasesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnPurchasesAccountRef_ListID)
                        If TaxOnPurchasesAccountRef_FullName <> "" And TaxOnPurchasesAccountRef_ListID = "" _
                            Then .CreateElement("FullName", TaxOnPurchasesAccountRef_FullName)
                        .EndAggregate("TaxOnPurchasesAccountRef")
                    End If
                    If IsTaxTrackedOnSales <> "" Then .CreateElement("IsTaxTrackedOnSales", .QBFormatBoolean(IsTaxTrackedOnSales))
                    If IsTaxOnTax <> "" Then .CreateElement("IsTaxOnTax", .QBFormatBoolean(IsTaxOnTax))
                End If
                ' Prefill accounts are written only when there are at most 3. With 4 or more,
                ' all of them are left out.
                If Me.prefillAccountRetList.Count < 4
                    ' Each prefill account writes itself into the builder in list order, after the
                    ' regional block and before CurrencyRef.
                    For Each dr As PrefillAccountRet In prefillAccountRetList
                        dr.BuildXml_AddRq()
                    Next
                End If
                ' The currency reference is the last element of the body. Anything added after
                ' it would land after CurrencyRef in the request.
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    ' The same ListID-over-FullName rule as the other references applies here.
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' "" means success. Callers must not treat a non-empty result as XML, because it
            ' is an error message.
            Return ""
        Catch ex As Exception
            ' The method label logged and recorded here is written "BuildXmlAddRq", without the
            ' underscore used in the method's name. A search of the log must use that spelling to
            ' find these entries.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' This method removes nothing that was written before the failure, so gXmlBuilder may
            ' hold a partial body. The caller decides what to do with it based on the non-empty
            ' result.
            Return ex.Message
        End Try
    End Function
    'BuildXml_ModRq
    Public Function BuildXml_ModRq() As String
        ' Writes the modify body in nearly the same order as the add body, with three differences.
        ' It starts with ListID and EditSequence, and it has no OpenBalance, OpenBalanceDate or
        ' ExternalGUID. Existing contacts and additional notes use their modify form, while
        ' additional contacts and prefill accounts use their add form, as in the add body.
        Try
            With gXmlBuilder
                ' CheckBeforeSend_ModRq requires both values. If it is skipped, the request
                ' goes out without them.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                ' EditSequence comes second, directly after ListID, and before Name.
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' Name is optional on modify. When it is empty, the element is left out and no
                ' name is sent.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' The ListID-over-FullName rule from the add body applies to every reference
                ' in this method as well.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' Address parts that are empty in this object are not sent at all. An update
                ' therefore carries only the address parts that hold text.
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or _
                VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" Or _
                VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or _
                VendorAddress_State <> "" Then
                    .OpenAggregateOnly("VendorAddress", "", "", "")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
                End If
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or _
                ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or _
                ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or _
                ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                    .OpenAggregateOnly("ShipAddress", "", "", "")
                    If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                    If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                    If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                    If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                    If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                    If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                    If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                    If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                    If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                    If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                    .EndAggregate("ShipAddress")
                End If
                ' The same plain-text contact fields as the add body, in the same order, follow
                ' the address aggregates.
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' The same limit of 8 as in the add body. With 9 or more, no contact is
                ' written.
                If Me.additionalContactList.Count < 9
                    For Each dr As AdditionalContact In additionalContactList
                        ' The additional contacts are written with their add form here as well.
                        ' The same count rule applies: 9 or more means none are written.
                        dr.BuildXml_AddRq()
                    Next
                End If
                ' Existing contacts use their modify form here, unlike the add body, which
                ' uses their add form.
                For Each dr As ContactsRet In contactsRetList
                    dr.BuildXml_ModRq()
                Next
                ' As in the add body, NameOnCheck, AccountNumber and Notes sit between the contact
                ' lists and the notes list.
                If NameOnCheck <> "" Then .CreateElement("NameOnCheck", NameOnCheck)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Notes also switch to their modify form in this body.
                For Each dr As AdditionalNotesRet In AdditionalNotesRetList
                    dr.BuildXml_ModRq()
                Next
                ' References are written in the order VendorTypeRef, TermsRef, then CreditLimit
                ' and VendorTaxIdent, the same order as in the add body.
                If VendorTypeRef_ListID <> "" Or VendorTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorTypeRef", "", "", "")
                    If VendorTypeRef_ListID <> "" Then .CreateElement("ListID", VendorTypeRef_ListID)
                    If VendorTypeRef_FullName <> "" And VendorTypeRef_ListID = "" Then .CreateElement("FullName", VendorTypeRef_FullName)
                    .EndAggregate("VendorTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' The same culture-dependent Decimal.Parse as in the add body. Non-numeric
                ' text ends the build with the returned message.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                ' VendorTaxIdent is sent unchanged, as in the add body.
                If VendorTaxIdent <> "" Then .CreateElement("VendorTaxIdent", VendorTaxIdent)
                ' The same region rule as in the add body. The 1099 flag is sent only when no
                ' UK, Canada or Australia flag is set.
                If Not gQBUK And Not gQBCA And Not gQBAU
                    If IsVendorEligibleFor1099 <> "" Then .CreateElement("IsVendorEligibleFor1099", .QBFormatBoolean(IsVendorEligibleFor1099))
                End If
                ' In this body BillingRateRef follows the 1099 flag directly, because the balance
                ' fields and ExternalGUID of the add body have no counterpart here.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" And BillingRateRef_ListID = "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                ' The sales-tax block is again limited to Australia, Canada or the UK, with
                ' the same element order as in the add body.
                If gQBAU Or gQBCA Or gQBUK
                    If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                        .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                        If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                        If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" _
                            Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                        .EndAggregate("SalesTaxCodeRef")
                    End If
                    If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                    If IsSalesTaxAgency <> "" Then .CreateElement("IsSalesTaxAgency", .QBFormatBoolean(IsSalesTaxAgency))
                    If SalesTaxReturnRef_ListID <> "" Or SalesTaxReturnRef_FullName <> "" Then
                        .OpenAggregateOnly("SalesTaxReturnRef", "", "", "")
                        If SalesTaxReturnRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnRef_ListID)
                        If SalesTaxReturnRef_FullName <> "" And SalesTaxReturnRef_ListID = "" _
                            Then .CreateElement("FullName", SalesTaxReturnRef_FullName)
                        .EndAggregate("SalesTaxReturnRef")
                    End If
                    If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                    If ReportingPeriod <> "" Then .CreateElement("ReportingPeriod", ReportingPeriod)
                    If IsTaxTrackedOnPurchases <> "" Then .CreateElement("IsTaxTrackedOnPurchases", .QBFormatBoolean(IsTaxTrackedOnPurchases))
                    If TaxOnPurchasesAccountRef_ListID <> "" Or TaxOnPurchasesAccountRef_FullName <> "" Then
                        .OpenAggregateOnly("TaxOnPurchasesAccountRef", "", "", "")
                        If TaxOnPurchasesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnPurchasesAccountRef_ListID)
                        If TaxOnPurchasesAccountRef_FullName <> "" And TaxOnPurchasesAccountRef_ListID = "" _
                            Then .CreateElement("FullName", TaxOnPurchasesAccountRef_FullName)
                        .EndAggregate("TaxOnPurchasesAccountRef")
                    End If
                    If IsTaxTrackedOnSales <> "" Then .CreateElement("IsTaxTrackedOnSales", .QBFormatBoolean(IsTaxTrackedOnSales))
                    If IsTaxOnTax <> "" Then .CreateElement("IsTaxOnTax", .QBFormatBoolean(IsTaxOnTax))
                End If
                ' The same limit of 3 as in the add body. With 4 or more, none are written.
                If Me.prefillAccountRetList.Count < 4
                    For Each dr As PrefillAccountRet In prefillAccountRetList
                        ' The prefill accounts are written with their add form in this body as
                        ' well, just as the additional contacts are.
                        dr.BuildXml_AddRq()
                    Next
                End If
                ' CurrencyRef closes the modify body as it does the add body. It is written only
                ' when its ListID or FullName is set.
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' "" means the modify body was written completely. Any other value is the error
            ' message from the Catch below.
            Return ""
        Catch ex As Exception
            ' Here the logged method label matches the method name, unlike the label used in
            ' BuildXml_AddRq.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' Any elements written before the exception remain in gXmlBuilder. The returned
            ' message is the only sign that the body is incomplete.
            Return ex.Message
        End Try
    End Function
End Class
