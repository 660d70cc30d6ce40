Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports IxlaTra.ManageData
Imports IxlaTra.ManageTable
Imports IxlaTra.Invoicing

''' <summary>
''' One customer record. SetDataFromDB fills it, CheckBeforeSend_AddRq or CheckBeforeSend_ModRq
''' validate it, and BuildXml_AddRq or BuildXml_ModRq append the request body to the shared
''' gXmlBuilder. Every method catches its own exceptions, logs them and records them through
''' NewError, so nothing is thrown to the caller.
''' </summary>
Public Class Customer

    ''' <summary>
    ''' The lists start empty. Sorting replaces a list instance rather than reordering it in place.
    ''' </summary>
    Public shipToAddressRetList As List(Of ShipToAddressRet) = New List(Of ShipToAddressRet)
    ''' <summary>
    ''' Both CheckBeforeSend functions count this list and reject more than 8 entries.
    ''' SortAdditionalContactRetBySeqNum replaces the field with a new, reordered list instead of
    ''' sorting this instance.
    ''' </summary>
    Public additionalContactList As List(Of AdditionalContact) = New List(Of AdditionalContact)
    ''' <summary>
    ''' SortContactsRetBySeqNum is the method in this class that touches this list, and it swaps the
    ''' field for a reordered copy rather than changing the existing list.
    ''' </summary>
    Public contactsRetList As List(Of ContactsRet) = New List(Of ContactsRet)
    ''' <summary>
    ''' Each entry writes its own elements right after the Notes element. The add request calls each
    ''' entry's BuildXml_AddRq and the update request calls its BuildXml_ModRq.
    ''' </summary>
    Public additionalNotesRetList As List(Of AdditionalNotesRet) = New List(Of AdditionalNotesRet)
    ''' <summary>
    ''' An empty string stands for no value. Both builders skip a field whose text is empty, so the
    ''' field is left out of the request rather than sent blank.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' CheckBeforeSend_ModRq requires this value, and the update request writes it directly after
    ''' ListID. The add request never writes it.
    ''' </summary>
    Public EditSequence As String = ""
    ''' <summary>
    ''' Required for adds only. In the update request it is written just when non-empty, so an
    ''' update may leave it out.
    ''' </summary>
    Public Name As String = ""
    Public FullName As String = ""
    ''' <summary>
    ''' Both builders pass this text through gXmlBuilder.QBFormatBoolean, so the request carries the
    ''' formatter's output rather than the loaded text.
    ''' </summary>
    Public IsActive As String = ""
    ''' <summary>
    ''' Every *Ref_ListID and *Ref_FullName pair in this class becomes one aggregate named after the
    ''' pair. The rule is the same for each pair: ListID wins when both are set.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    Public PrintAs As String = ""
    ''' <summary>
    ''' The ten BillAddress_ fields become children of one BillAddress aggregate, written in this
    ''' order: Addr1 to Addr5, City, State, PostalCode, Country, Note.
    ''' </summary>
    Public BillAddress_Addr1 As String = ""
    Public BillAddress_Addr2 As String = ""
    Public BillAddress_Addr3 As String = ""
    Public BillAddress_Addr4 As String = ""
    Public BillAddress_Addr5 As String = ""
    Public BillAddress_City As String = ""
    Public BillAddress_State As String = ""
    Public BillAddress_PostalCode As String = ""
    Public BillAddress_Country As String = ""
    Public BillAddress_Note As String = ""
    ''' <summary>
    ''' The ShipAddress_ fields follow the same layout and rules as the BillAddress_ fields, inside
    ''' a ShipAddress aggregate.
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
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    Public CustomerTypeRef_ListID As String = ""
    Public CustomerTypeRef_FullName As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    ''' <summary>
    ''' Must hold text that Decimal.Parse accepts in the current culture. Only the add request reads
    ''' it, so a bad value can fail an add but never an update.
    ''' </summary>
    Public Balance As String = ""
    ''' <summary>
    ''' Only the add request writes this field, and only when QBFormatDate returns non-empty text
    ''' for it.
    ''' </summary>
    Public OpenBalanceDate As String = ""
    Public TotalBalance As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' Both builders write this pair only when gQBAU, gQBCA and gQBUK are all False.
    ''' </summary>
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    ''' <summary>
    ''' Written only when at least one of gQBAU, gQBCA or gQBUK is True. That is the opposite
    ''' condition to the ItemSalesTaxRef pair.
    ''' </summary>
    Public SalesTaxCountry As String = ""
    Public ResaleNumber As String = ""
    Public AccountNumber As String = ""
    ''' <summary>
    ''' Both builders parse this value with Decimal.Parse. Text that does not parse ends the whole
    ''' build through the handler.
    ''' </summary>
    Public CreditLimit As String = ""
    Public PFDPaymentMethodRef_ListID As String = ""
    Public PFDPaymentMethodRef_FullName As String = ""
    ''' <summary>
    ''' This field and the five after it form the CreditCardInfo aggregate. Both builders write that
    ''' aggregate only when Preferences.IsPersonalDataAccessAllowed is true.
    ''' </summary>
    Public CreditCardNumber As String = ""
    ''' <summary>
    ''' Must be empty or text that Int32.Parse accepts. Exactly "0" here or in ExpirationYear drops
    ''' the whole card aggregate.
    ''' </summary>
    Public ExpirationMonth As String = ""
    Public ExpirationYear As String = ""
    Public NameOnCard As String = ""
    Public CreditCardAddress As String = ""
    Public CreditCardPostalCode As String = ""
    Public JobStatus As String = ""
    ''' <summary>
    ''' All three job date fields follow the same rules in each builder, each passing through
    ''' QBFormatDate before it is written.
    ''' </summary>
    Public JobStartDate As String = ""
    Public JobProjectedEndDate As String = ""
    Public JobEndDate As String = ""
    Public JobDesc As String = ""
    Public JobTypeRef_ListID As String = ""
    Public JobTypeRef_FullName As String = ""
    Public Notes As String = ""
    Public PriceLevelRef_ListID As String = ""
    Public PriceLevelRef_FullName As String = ""
    ''' <summary>
    ''' Written only under the same gQBAU, gQBCA and gQBUK condition as SalesTaxCountry. It is
    ''' placed near the end of the request, after PriceLevelRef.
    ''' </summary>
    Public TaxRegistrationNumber As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public DeliveryMethod As String = ""
    Public JobTitle As String = ""
    Public Cc As String = ""
    Public PreferredDeliveryMethod As String = ""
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
    ''' Holds the requested operation in lower case as loaded by SetDataFromDB.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields and turns DBNull into an empty string. Every column named
    ''' here must exist in the row. A missing column throws and the handler logs it; fields before
    ''' the failing column already hold the new values, while fields after it keep their previous
    ''' ones. dr is late bound, so non-string column values are converted to String implicitly on
    ''' assignment.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' The first column that fails to read or convert ends the load here. No column after it is
        ' tried.
        Try

            ' IsDBNull is tested before every assignment because converting DBNull.Value to String
            ' throws InvalidCastException. Each column is therefore looked up twice, once for the
            ' test and once for the value.
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else ListID = dr("ListID")
            End If
            ' gIDKEYUpdating is a shared value, not a field of this instance. It is set before any
            ' other column is read so that a failure on a later column is logged with this
            ' record's ListID. Every error handler in this class reports gIDKEYUpdating, so once
            ' another record has been loaded, errors raised by this instance are reported under
            ' that other record's ListID. When ListID is null the key is empty.
            gIDKEYUpdating = ListID
            ' Every remaining column follows the same pattern. The order of these blocks matters
            ' only for which fields already hold new values when a later column fails.
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else Name = dr("Name")
            End If
            If IsDBNull(dr("FullName")) Then
                FullName = ""
            Else FullName = dr("FullName")
            End If
            ' A Boolean column arrives here as "True" or "False" through implicit conversion, and
            ' that text is what QBFormatBoolean later receives.
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("ParentRef_ListID")) Then
                ParentRef_ListID = ""
            Else ParentRef_ListID = dr("ParentRef_ListID")
            End If
            If IsDBNull(dr("ParentRef_FullName")) Then
                ParentRef_FullName = ""
            Else ParentRef_FullName = dr("ParentRef_FullName")
            End If
            If IsDBNull(dr("Sublevel")) Then
                Sublevel = ""
            Else Sublevel = dr("Sublevel")
            End If
            If IsDBNull(dr("CompanyName")) Then
                CompanyName = ""
            Else CompanyName = dr("CompanyName")
            End If
            If IsDBNull(dr("Salutation")) Then
                Salutation = ""
            Else Salutation = dr("Salutation")
            End If
            If IsDBNull(dr("FirstName")) Then
                FirstName = ""
            Else FirstName = dr("FirstName")
            End If
            If IsDBNull(dr("MiddleName")) Then
                MiddleName = ""
            Else MiddleName = dr("MiddleName")
            End If
            If IsDBNull(dr("LastName")) Then
                LastName = ""
            Else LastName = dr("LastName")
            End If
            If IsDBNull(dr("Suffix")) Then
                Suffix = ""
            Else Suffix = dr("Suffix")
            End If
            If IsDBNull(dr("PrintAs")) Then
                PrintAs = ""
            Else PrintAs = dr("PrintAs")
            End If
            ' Text is copied without trimming. A column holding only spaces therefore counts as
            ' non-empty, and the builders will open the address aggregate for it.
            If IsDBNull(dr("BillAddress_Addr1")) Then
                BillAddress_Addr1 = ""
            Else BillAddress_Addr1 = dr("BillAddress_Addr1")
            End If
            If IsDBNull(dr("BillAddress_Addr2")) Then
                BillAddress_Addr2 = ""
            Else BillAddress_Addr2 = dr("BillAddress_Addr2")
            End If
            If IsDBNull(dr("BillAddress_Addr3")) Then
                BillAddress_Addr3 = ""
            Else BillAddress_Addr3 = dr("BillAddress_Addr3")
            End If
            If IsDBNull(dr("BillAddress_Addr4")) Then
                BillAddress_Addr4 = ""
            Else BillAddress_Addr4 = dr("BillAddress_Addr4")
            End If
            If IsDBNull(dr("BillAddress_Addr5")) Then
                BillAddress_Addr5 = ""
            Else BillAddress_Addr5 = dr("BillAddress_Addr5")
            End If
            If IsDBNull(dr("BillAddress_City")) Then
                BillAddress_City = ""
            Else BillAddress_City = dr("BillAddress_City")
            End If
            If IsDBNull(dr("BillAddress_State")) Then
                BillAddress_State = ""
            Else BillAddress_State = dr("BillAddress_State")
            End If
            If IsDBNull(dr("BillAddress_PostalCode")) Then
                BillAddress_PostalCode = ""
            Else BillAddress_PostalCode = dr("BillAddress_PostalCode")
            End If
            If IsDBNull(dr("BillAddress_Country")) Then
                BillAddress_Country = ""
            Else BillAddress_Country = dr("BillAddress_Country")
            End If
            If IsDBNull(dr("BillAddress_Note")) Then
                BillAddress_Note = ""
            Else BillAddress_Note = dr("BillAddress_Note")
            End If
            If IsDBNull(dr("ShipAddress_Addr1")) Then
                ShipAddress_Addr1 = ""
            Else ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            End If
            If IsDBNull(dr("ShipAddress_Addr2")) Then
                ShipAddress_Addr2 = ""
            Else ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            End If
            If IsDBNull(dr("ShipAddress_Addr3")) Then
                ShipAddress_Addr3 = ""
            Else ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            End If
            If IsDBNull(dr("ShipAddress_Addr4")) Then
                ShipAddress_Addr4 = ""
            Else ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            End If
            If IsDBNull(dr("ShipAddress_Addr5")) Then
                ShipAddress_Addr5 = ""
            Else ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            End If
            If IsDBNull(dr("ShipAddress_City")) Then
                ShipAddress_City = ""
            Else ShipAddress_City = dr("ShipAddress_City")
            End If
            If IsDBNull(dr("ShipAddress_State")) Then
                ShipAddress_State = ""
            Else ShipAddress_State = dr("ShipAddress_State")
            End If
            If IsDBNull(dr("ShipAddress_PostalCode")) Then
                ShipAddress_PostalCode = ""
            Else ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            End If
            If IsDBNull(dr("ShipAddress_Country")) Then
                ShipAddress_Country = ""
            Else ShipAddress_Country = dr("ShipAddress_Country")
            End If
            If IsDBNull(dr("ShipAddress_Note")) Then
                ShipAddress_Note = ""
            Else ShipAddress_Note = dr("ShipAddress_Note")
            End If
            If IsDBNull(dr("Phone")) Then
                Phone = ""
            Else Phone = dr("Phone")
            End If
            If IsDBNull(dr("Mobile")) Then
                Mobile = ""
            Else Mobile = dr("Mobile")
            End If
            If IsDBNull(dr("Pager")) Then
                Pager = ""
            Else Pager = dr("Pager")
            End If
            If IsDBNull(dr("AltPhone")) Then
                AltPhone = ""
            Else AltPhone = dr("AltPhone")
            End If
            If IsDBNull(dr("Fax")) Then
                Fax = ""
            Else Fax = dr("Fax")
            End If
            If IsDBNull(dr("Email")) Then
                Email = ""
            Else Email = dr("Email")
            End If
            If IsDBNull(dr("Contact")) Then
                Contact = ""
            Else Contact = dr("Contact")
            End If
            If IsDBNull(dr("AltContact")) Then
                AltContact = ""
            Else AltContact = dr("AltContact")
            End If
            If IsDBNull(dr("CustomerTypeRef_ListID")) Then
                CustomerTypeRef_ListID = ""
            Else CustomerTypeRef_ListID = dr("CustomerTypeRef_ListID")
            End If
            If IsDBNull(dr("CustomerTypeRef_FullName")) Then
                CustomerTypeRef_FullName = ""
            Else CustomerTypeRef_FullName = dr("CustomerTypeRef_FullName")
            End If
            If IsDBNull(dr("TermsRef_ListID")) Then
                TermsRef_ListID = ""
            Else TermsRef_ListID = dr("TermsRef_ListID")
            End If
            If IsDBNull(dr("TermsRef_FullName")) Then
                TermsRef_FullName = ""
            Else TermsRef_FullName = dr("TermsRef_FullName")
            End If
            If IsDBNull(dr("SalesRepRef_ListID")) Then
                SalesRepRef_ListID = ""
            Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            End If
            If IsDBNull(dr("SalesRepRef_FullName")) Then
                SalesRepRef_FullName = ""
            Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            End If
            ' A numeric column becomes text in the current culture, the same culture Decimal.Parse
            ' uses in the add builder, so the text reads back as the same number.
            If IsDBNull(dr("Balance")) Then
                Balance = ""
            Else Balance = dr("Balance")
            End If
            If IsDBNull(dr("OpenBalanceDate")) Then
                OpenBalanceDate = ""
            Else OpenBalanceDate = dr("OpenBalanceDate")
            End If
            If IsDBNull(dr("TotalBalance")) Then
                TotalBalance = ""
            Else TotalBalance = dr("TotalBalance")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = ""
            Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = ""
            Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If
            If IsDBNull(dr("SalesTaxCountry")) Then
                SalesTaxCountry = ""
            Else SalesTaxCountry = dr("SalesTaxCountry")
            End If
            If IsDBNull(dr("ResaleNumber")) Then
                ResaleNumber = ""
            Else ResaleNumber = dr("ResaleNumber")
            End If
            If IsDBNull(dr("AccountNumber")) Then
                AccountNumber = ""
            Else AccountNumber = dr("AccountNumber")
            End If
            ' Converted the same way as Balance. Both builders later parse it back with
            ' Decimal.Parse.
            If IsDBNull(dr("CreditLimit")) Then
                CreditLimit = ""
            Else CreditLimit = dr("CreditLimit")
            End If
            If IsDBNull(dr("PFDPaymentMethodRef_ListID")) Then
                PFDPaymentMethodRef_ListID = ""
            Else PFDPaymentMethodRef_ListID = dr("PFDPaymentMethodRef_ListID")
            End If
            If IsDBNull(dr("PFDPaymentMethodRef_FullName")) Then
                PFDPaymentMethodRef_FullName = ""
            Else PFDPaymentMethodRef_FullName = dr("PFDPaymentMethodRef_FullName")
            End If
            ' The card number is copied whatever Preferences.IsPersonalDataAccessAllowed holds.
            ' That setting is checked only when a request is built.
            If IsDBNull(dr("CreditCardNumber")) Then
                CreditCardNumber = ""
            Else CreditCardNumber = dr("CreditCardNumber")
            End If
            ' A numeric 0 in this column becomes the text "0", which is the value both builders
            ' treat as a reason to leave CreditCardInfo out.
            If IsDBNull(dr("ExpirationMonth")) Then
                ExpirationMonth = ""
            Else ExpirationMonth = dr("ExpirationMonth")
            End If
            If IsDBNull(dr("ExpirationYear")) Then
                ExpirationYear = ""
            Else ExpirationYear = dr("ExpirationYear")
            End If
            If IsDBNull(dr("NameOnCard")) Then
                NameOnCard = ""
            Else NameOnCard = dr("NameOnCard")
            End If
            If IsDBNull(dr("CreditCardAddress")) Then
                CreditCardAddress = ""
            Else CreditCardAddress = dr("CreditCardAddress")
            End If
            If IsDBNull(dr("CreditCardPostalCode")) Then
                CreditCardPostalCode = ""
            Else CreditCardPostalCode = dr("CreditCardPostalCode")
            End If
            If IsDBNull(dr("JobStatus")) Then
                JobStatus = ""
            Else JobStatus = dr("JobStatus")
            End If
            ' A date-typed column is turned into text by implicit conversion. QBFormatDate later
            ' decides whether that text can be sent at all.
            If IsDBNull(dr("JobStartDate")) Then
                JobStartDate = ""
            Else JobStartDate = dr("JobStartDate")
            End If
            If IsDBNull(dr("JobProjectedEndDate")) Then
                JobProjectedEndDate = ""
            Else JobProjectedEndDate = dr("JobProjectedEndDate")
            End If
            If IsDBNull(dr("JobEndDate")) Then
                JobEndDate = ""
            Else JobEndDate = dr("JobEndDate")
            End If
            If IsDBNull(dr("JobDesc")) Then
                JobDesc = ""
            Else JobDesc = dr("JobDesc")
            End If
            If IsDBNull(dr("JobTypeRef_ListID")) Then
                JobTypeRef_ListID = ""
            Else JobTypeRef_ListID = dr("JobTypeRef_ListID")
            End If
            If IsDBNull(dr("JobTypeRef_FullName")) Then
                JobTypeRef_FullName = ""
            Else JobTypeRef_FullName = dr("JobTypeRef_FullName")
            End If
            If IsDBNull(dr("Notes")) Then
                Notes = ""
            Else Notes = dr("Notes")
            End If
            If IsDBNull(dr("PriceLevelRef_ListID")) Then
                PriceLevelRef_ListID = ""
            Else PriceLevelRef_ListID = dr("PriceLevelRef_ListID")
            End If
            If IsDBNull(dr("PriceLevelRef_FullName")) Then
                PriceLevelRef_FullName = ""
            Else PriceLevelRef_FullName = dr("PriceLevelRef_FullName")
            End If
            If IsDBNull(dr("TaxRegistrationNumber")) Then
                TaxRegistrationNumber = ""
            Else TaxRegistrationNumber = dr("TaxRegistrationNumber")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("DeliveryMethod")) Then
                DeliveryMethod = ""
            Else DeliveryMethod = dr("DeliveryMethod")
            End If
            If IsDBNull(dr("JobTitle")) Then
                JobTitle = ""
            Else JobTitle = dr("JobTitle")
            End If
            If IsDBNull(dr("Cc")) Then
                Cc = ""
            Else Cc = dr("Cc")
            End If
            If IsDBNull(dr("PreferredDeliveryMethod")) Then
                PreferredDeliveryMethod = ""
            Else PreferredDeliveryMethod = dr("PreferredDeliveryMethod")
            End If
            ' All fifteen CustomField columns must exist in the row, like every other column read
            ' here, or the load stops at the first one that is missing.
            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else CustomField1 = dr("CustomField1")
            End If
            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else CustomField2 = dr("CustomField2")
            End If
            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else CustomField3 = dr("CustomField3")
            End If
            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else CustomField4 = dr("CustomField4")
            End If
            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else CustomField5 = dr("CustomField5")
            End If
            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else CustomField6 = dr("CustomField6")
            End If
            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else CustomField7 = dr("CustomField7")
            End If
            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else CustomField8 = dr("CustomField8")
            End If
            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else CustomField9 = dr("CustomField9")
            End If
            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else CustomField10 = dr("CustomField10")
            End If
            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else CustomField11 = dr("CustomField11")
            End If
            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else CustomField12 = dr("CustomField12")
            End If
            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else CustomField13 = dr("CustomField13")
            End If
            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else CustomField14 = dr("CustomField14")
            End If
            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else CustomField15 = dr("CustomField15")
            End If
            ' Copied as text without any format check. The add request writes it exactly as
            ' loaded.
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else UserData = dr("UserData")
            End If
            ' Operation is the only field lower-cased on load, so code comparing it must use
            ' lower-case text.
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' When the failing column is ListID itself, gIDKEYUpdating has not been set yet. The
            ' entry then carries the key of whichever record was loaded before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Customer: " & gIDKEYUpdating, gMyName, False)
            ' The error is recorded and not rethrown. The Sub returns nothing, so a caller cannot
            ' tell a partial load from a complete one from this call alone.
            NewError("Customer", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the record may be sent as an add, otherwise the reasons joined
    ''' without separators. An exception is also returned as its message, so any non-empty result
    ''' means the record must not be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        ' The list fields are Public. If one were set to Nothing from outside, .Count would throw,
        ' and the handler would return that message as the result.
        Try

            ' Reasons accumulate so that one call reports every failed rule. Example: an empty
            ' Name plus 9 contacts gives the name message followed directly by "You can only link
            ' up 8 AdditionalContact. You are linking 9."
            Dim oMessage As String = ""

            ' Only the empty string is rejected, so a Name made of spaces passes this check.
            If Name = "" Then oMessage &= "To add a customer record, you need to enter a name."
            ' The 50 ship-to limit is checked only for adds, while CheckBeforeSend_ModRq checks
            ' only the 8-contact limit. Example: 51 entries produce "...You are linking 51."
            If shipToAddressRetList.Count > 50 Then oMessage &= "You can only link up 50 ShipToAddress. You are linking " & shipToAddressRetList.Count.ToString & "."
            ' The test is strictly greater than, so exactly 8 entries pass and 9 fail.
            If additionalContactList.Count > 8 Then oMessage &= "You can only link up 8 AdditionalContact. You are linking " & additionalContactList.Count.ToString & "."

            ' Callers must test only whether the result is empty. The wording and order of the
            ' messages carry no other meaning.
            Return oMessage

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Customer: " & gIDKEYUpdating, gMyName, False)
            ' The failure goes to both glog and NewError, and each is tagged with gIDKEYUpdating
            ' rather than this instance's ListID.
            NewError("Customer", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string when the record can be sent as an update. ListID and EditSequence
    ''' must both be non-empty, and unlike the add check, Name is not required.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try

            ' As in the add check, reasons are joined with no separator. An empty ListID and an
            ' empty EditSequence together give two sentences run together.
            Dim oMessage As String = ""

            ' Only emptiness is checked, so any non-empty text counts as a valid ListID here.
            If ListID = "" Then oMessage &= "To update a customer record, you have to provide a valid ListID."
            ' Like ListID, any non-empty text passes, and no format is checked.
            If EditSequence = "" Then oMessage &= "To update a customer record, you have to provide a valid EditSequence."
            ' This is the same 8-entry limit as the add check. The update check has no ship-to
            ' limit, so 51 ship-to entries pass here.
            If additionalContactList.Count > 8 Then oMessage &= "You can only link up 8 AdditionalContact. You are linking " & additionalContactList.Count.ToString & "."

            ' An empty result means both keys are present and the contact count is within the
            ' limit.
            Return oMessage

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned so the caller blocks the update just as it would for
            ' a failed rule.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Appends the add request body for this customer to the shared gXmlBuilder and returns an
    ''' empty string, or the exception message on failure. Elements are written in the order of the
    ''' statements below, so moving a block moves its element in the request. After an exception,
    ''' the elements written before the failure stay in gXmlBuilder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' An exception from a parse, a formatter or a child builder jumps to the handler and skips
        ' every later element.
        Try
            ' Every call that starts with a dot goes to the shared gXmlBuilder. This method opens
            ' and closes no outer request element of its own, so it writes only the inner body.
            With gXmlBuilder

                ' CheckBeforeSend_AddRq requires Name, so once it has passed, Name is always the
                ' first element written.
                If Name <> "" Then .CreateElement("Name", Name)
                ' When set, IsActive comes right after Name and is written through
                ' QBFormatBoolean.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' Each reference aggregate is opened only when its ListID or FullName is set, so
                ' no empty aggregate is written. Inside it ListID takes priority: FullName is sent
                ' only when ListID is empty, never both.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    ' Each OpenAggregateOnly is paired with an EndAggregate of the same name
                    ' inside the same If. The structure stays balanced as long as no exception
                    ' occurs between the two calls.
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    ' Example: ClassRef_ListID "A" with ClassRef_FullName "B" writes a ClassRef
                    ' holding only ListID "A". With ListID empty, the same record would write
                    ' FullName "B" instead.
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' ParentRef follows ClassRef and uses the same pairing.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                ' Each name part is optional and written on its own, so any subset of CompanyName,
                ' Salutation, FirstName, MiddleName and LastName may appear, always in this order.
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                ' JobTitle sits here among the name parts, not with the job fields further down.
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' The aggregate is written only when at least one part of the address is set, and
                ' each part inside is then written only if it is non-empty.
                If BillAddress_Addr1 <> "" _
                    Or BillAddress_Addr2 <> "" _
                    Or BillAddress_Addr3 <> "" _
                    Or BillAddress_Addr4 <> "" _
                    Or BillAddress_Addr5 <> "" _
                    Or BillAddress_City <> "" _
                    Or BillAddress_State <> "" _
                    Or BillAddress_PostalCode <> "" _
                    Or BillAddress_Country <> "" _
                    Or BillAddress_Note <> "" _
                    Or BillAddress_PostalCode <> "" _
                    Or BillAddress_State <> "" Then
                    ' Only non-empty parts are written inside. An address with just City "X"
                    ' therefore produces a BillAddress aggregate holding a single City element.
                    .OpenAggregateOnly("BillAddress", "", "", "")
                    If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                    If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                    If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                    If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                    If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                    If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                    If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                    If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                    If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                    If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                    .EndAggregate("BillAddress")
                End If
                If ShipAddress_Addr1 <> "" _
                    Or ShipAddress_Addr2 <> "" _
                    Or ShipAddress_Addr3 <> "" _
                    Or ShipAddress_Addr4 <> "" _
                    Or ShipAddress_Addr5 <> "" _
                    Or ShipAddress_City <> "" _
                    Or ShipAddress_State <> "" _
                    Or ShipAddress_PostalCode <> "" _
                    Or ShipAddress_Country <> "" _
                    Or ShipAddress_Note <> "" _
                    Or ShipAddress_PostalCode <> "" _
                    Or ShipAddress_State <> "" Then
                    ' The ship address follows the bill address, with the same rule for each part.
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

                ' Sorting here reorders shipToAddressRetList itself, not a copy, before the
                ' entries are written.
                If gSortRecordsBySeqNum Then SortshipToAddressRetBySeqNum()

                ' The loop reads shipToAddressRetList after any sort above has replaced it, so it
                ' walks the sorted list. An empty list writes nothing here.
                For Each ShipToAddressRet1 As ShipToAddressRet In shipToAddressRetList
                    ' Each entry appends its own elements to gXmlBuilder at this point, between
                    ' the ship address and the phone fields. The add request passes False here,
                    ' and the update request passes True.
                    ShipToAddressRet1.BuildXml_AddRq(False)
                Next

                ' Phone through AltContact are plain optional elements, written in this fixed
                ' order.
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' CustomerTypeRef, TermsRef and SalesRepRef follow the contact fields, each with
                ' the same rule that ListID wins over FullName.
                If CustomerTypeRef_ListID <> "" _
                Or CustomerTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerTypeRef", "", "", "")
                    If CustomerTypeRef_ListID <> "" Then .CreateElement("ListID", CustomerTypeRef_ListID)
                    If CustomerTypeRef_FullName <> "" _
                    And CustomerTypeRef_ListID = "" Then .CreateElement("FullName", CustomerTypeRef_FullName)
                    .EndAggregate("CustomerTypeRef")
                End If
                If TermsRef_ListID <> "" _
                Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" _
                    And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If SalesRepRef_ListID <> "" _
                Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" _
                    And SalesRepRef_ListID = "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' Balance is sent under the element name OpenBalance. Decimal.Parse uses the
                ' current culture, so a value that does not parse throws and ends the build
                ' through the handler.
                If Balance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimalTotal(Decimal.Parse(Balance)))
                ' OpenBalanceDate follows OpenBalance directly, and only the add request writes
                ' either of them.
                If OpenBalanceDate <> "" Then
                    ' When QBFormatDate returns empty text, the date is dropped silently, with no
                    ' error logged and no message returned.
                    If .QBFormatDate(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))

                End If
                ' SalesTaxCodeRef is written whatever gQBAU, gQBCA and gQBUK hold, unlike the two
                ' groups below.
                If SalesTaxCodeRef_ListID <> "" _
                Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" _
                    And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' ItemSalesTaxRef is written only when none of gQBAU, gQBCA or gQBUK is set.
                ' SalesTaxCountry and TaxRegistrationNumber are written only when at least one of
                ' them is set. The two groups therefore never appear together.
                If Not (gQBAU) And Not (gQBCA) And Not (gQBUK) Then
                    ' Even when the flag test passes, the aggregate is skipped if both its ListID
                    ' and its FullName are empty.
                    If ItemSalesTaxRef_ListID <> "" _
                    Or ItemSalesTaxRef_FullName <> "" Then
                        .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                        If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                        If ItemSalesTaxRef_FullName <> "" _
                        And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                        .EndAggregate("ItemSalesTaxRef")
                    End If
                End If
                ' This test is the logical complement of the one above (by De Morgan's law), so
                ' exactly one of the two blocks runs for any values of the three flags.
                If gQBAU Or gQBCA Or gQBUK Then
                    If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                End If
                ' ResaleNumber and AccountNumber are passed through as loaded, with no formatting.
                If ResaleNumber <> "" Then .CreateElement("ResaleNumber", ResaleNumber)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                ' CreditLimit follows the same rule as Balance and must parse as a Decimal in the
                ' current culture.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                If PFDPaymentMethodRef_ListID <> "" _
                Or PFDPaymentMethodRef_FullName <> "" Then
                    ' The PFDPaymentMethodRef fields are sent under the element name
                    ' PreferredPaymentMethodRef.
                    .OpenAggregateOnly("PreferredPaymentMethodRef", "", "", "")
                    If PFDPaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PFDPaymentMethodRef_ListID)
                    If PFDPaymentMethodRef_FullName <> "" _
                    And PFDPaymentMethodRef_ListID = "" Then .CreateElement("FullName", PFDPaymentMethodRef_FullName)
                    .EndAggregate("PreferredPaymentMethodRef")
                End If
                ' Card details are written only when Preferences.IsPersonalDataAccessAllowed is
                ' true.
                If Preferences.IsPersonalDataAccessAllowed Then
                    ' A value of "0" in either ExpirationMonth or ExpirationYear suppresses the
                    ' whole CreditCardInfo aggregate, card number included. Empty strings pass
                    ' this test, so the aggregate can still be written with no expiry elements.
                    If ExpirationMonth <> "0" And
                            ExpirationYear <> "0" Then
                        ' This inner test keeps a card record with every field empty from
                        ' producing an empty CreditCardInfo element.
                        If CreditCardNumber <> "" _
                        Or ExpirationMonth <> "" _
                        Or ExpirationYear <> "" _
                        Or NameOnCard <> "" _
                        Or CreditCardAddress <> "" _
                        Or CreditCardPostalCode <> "" Then

                            ' Inside, each of the six elements is again written only if non-empty,
                            ' so only the card fields that are set appear.
                            .OpenAggregateOnly("CreditCardInfo", "", "", "")
                            If CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CreditCardNumber)
                            ' Int32.Parse with NumberStyles.Integer accepts surrounding whitespace
                            ' and a leading sign, so "07" is sent as 7. Non-numeric text throws
                            ' and ends the build through the handler.
                            If ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", Int32.Parse(ExpirationMonth, Globalization.NumberStyles.Integer))
                            ' The year is parsed the same way as the month. The parsed Integer,
                            ' not the original text, is handed to CreateElement, so " 07" and "7"
                            ' give the same element.
                            If ExpirationYear <> "" Then .CreateElement("ExpirationYear", Int32.Parse(ExpirationYear, Globalization.NumberStyles.Integer))
                            ' NameOnCard, CreditCardAddress and CreditCardPostalCode are written
                            ' as loaded text, with no validation.
                            If NameOnCard <> "" Then .CreateElement("NameOnCard", NameOnCard)
                            If CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CreditCardAddress)
                            If CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CreditCardPostalCode)
                            .EndAggregate("CreditCardInfo")
                        End If
                    End If
                End If
                ' JobStatus is written as loaded text, with no formatting applied.
                If JobStatus <> "" Then .CreateElement("JobStatus", JobStatus)
                ' QBFormatDate is called twice, and the element is written only when it returns
                ' non-empty text. A date it cannot format is therefore left out instead of being
                ' sent empty.
                If JobStartDate <> "" Then
                    If .QBFormatDate(JobStartDate) <> "" Then .CreateElement("JobStartDate", .QBFormatDate(JobStartDate))
                End If
                If JobProjectedEndDate <> "" Then
                    ' JobProjectedEndDate follows the same double-call rule as JobStartDate, so a
                    ' value QBFormatDate cannot format is left out.
                    If .QBFormatDate(JobProjectedEndDate) <> "" Then .CreateElement("JobProjectedEndDate", .QBFormatDate(JobProjectedEndDate))
                End If
                If JobEndDate <> "" Then
                    ' JobEndDate is handled the same way and closes the run of job dates.
                    If .QBFormatDate(JobEndDate) <> "" Then .CreateElement("JobEndDate", .QBFormatDate(JobEndDate))
                End If
                ' JobDesc and then JobTypeRef complete the job group before Notes.
                If JobDesc <> "" Then .CreateElement("JobDesc", JobDesc)
                If JobTypeRef_ListID <> "" _
                Or JobTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("JobTypeRef", "", "", "")
                    If JobTypeRef_ListID <> "" Then .CreateElement("ListID", JobTypeRef_ListID)
                    If JobTypeRef_FullName <> "" _
                    And JobTypeRef_ListID = "" Then .CreateElement("FullName", JobTypeRef_FullName)
                    .EndAggregate("JobTypeRef")
                End If
                ' Notes is a single text element. The AdditionalNotesRet entries come after it as
                ' separate elements.
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Additional notes
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                ' Note entries follow Notes. When gSortRecordsBySeqNum is set they are written in
                ' SeqNum order with the -1 entries last.
                For Each AdditionalListLine As AdditionalNotesRet In additionalNotesRetList
                    ' Each note entry writes its own elements at this point in the request, in
                    ' list order.
                    AdditionalListLine.BuildXml_AddRq()
                Next
                ' PreferredDeliveryMethod must stay below the note loop to keep the element order
                ' the builder produces.
                If PreferredDeliveryMethod <> "" Then .CreateElement("PreferredDeliveryMethod", PreferredDeliveryMethod)

                ' PriceLevelRef uses the same rule that ListID wins over FullName.
                If PriceLevelRef_ListID <> "" _
                Or PriceLevelRef_FullName <> "" Then
                    .OpenAggregateOnly("PriceLevelRef", "", "", "")
                    If PriceLevelRef_ListID <> "" Then .CreateElement("ListID", PriceLevelRef_ListID)
                    If PriceLevelRef_FullName <> "" _
                    And PriceLevelRef_ListID = "" Then .CreateElement("FullName", PriceLevelRef_FullName)
                    .EndAggregate("PriceLevelRef")
                End If
                ' ExternalGUID is written only by the add request.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Uses the same flag test as SalesTaxCountry, but sits near the end of the body
                ' instead of beside it.
                If gQBAU Or gQBCA Or gQBUK Then
                    If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                End If
                ' CurrencyRef is the last element of the add body.
                If CurrencyRef_ListID <> "" _
                Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" _
                    And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If

            End With


            ' This is reached only when every step above succeeded. The empty string is the
            ' success signal the caller tests for.
            Return ""

        Catch ex As Exception
            ' The log and error entries name this method BuildXmlAddRq, without the underscore, so
            ' search for that spelling when tracing failures.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' The returned message tells the caller the build failed. Whatever was already written
            ' stays in gXmlBuilder and is not removed here.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds the update request body in gXmlBuilder in the same layout as BuildXml_AddRq, led by
    ''' ListID and EditSequence. Unlike the add request, it writes no OpenBalance, OpenBalanceDate
    ''' or ExternalGUID, and it calls the update builders of the note entries. Returns an empty
    ''' string on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        ' As in the add builder, a failure ends the build and leaves the earlier elements in
        ' gXmlBuilder.
        Try

            ' Both builders append to the same shared instance. Starting another record's body
            ' before this one is taken would mix their elements together.
            With gXmlBuilder

                ' provide ListID and EditSequence for update
                If ListID <> "" Then .CreateElement("ListID", ListID)

                ' CheckBeforeSend_ModRq requires both ListID and EditSequence, so once it has
                ' passed, both elements are always written first.
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' Name is optional in an update and is written only when non-empty.
                If Name <> "" Then .CreateElement("Name", Name)
                ' Uses the same QBFormatBoolean conversion as the add request.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' From ClassRef through ShipAddress, the elements match the add request one for
                ' one.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' Uses the same rule as the add request: the aggregate opens only when some part
                ' is set, and only set parts are written inside it.
                If BillAddress_Addr1 <> "" _
                    Or BillAddress_Addr2 <> "" _
                    Or BillAddress_Addr3 <> "" _
                    Or BillAddress_Addr4 <> "" _
                    Or BillAddress_Addr5 <> "" _
                    Or BillAddress_City <> "" _
                    Or BillAddress_State <> "" _
                    Or BillAddress_PostalCode <> "" _
                    Or BillAddress_Country <> "" _
                    Or BillAddress_Note <> "" _
                    Or BillAddress_PostalCode <> "" _
                    Or BillAddress_State <> "" Then
                    .OpenAggregateOnly("BillAddress", "", "", "")
                    If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                    If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                    If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                    If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                    If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                    If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                    If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                    If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                    If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                    If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                    .EndAggregate("BillAddress")
                End If
                If ShipAddress_Addr1 <> "" _
                    Or ShipAddress_Addr2 <> "" _
                    Or ShipAddress_Addr3 <> "" _
                    Or ShipAddress_Addr4 <> "" _
                    Or ShipAddress_Addr5 <> "" _
                    Or ShipAddress_City <> "" _
                    Or ShipAddress_State <> "" _
                    Or ShipAddress_PostalCode <> "" _
                    Or ShipAddress_Country <> "" _
                    Or ShipAddress_Note <> "" _
                    Or ShipAddress_PostalCode <> "" _
                    Or ShipAddress_State <> "" Then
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

                ' Sorting runs for updates too and replaces the stored list, just as in the add
                ' request.
                If gSortRecordsBySeqNum Then SortshipToAddressRetBySeqNum()

                ' An empty list writes nothing here, and the update check sets no limit on the
                ' count.
                For Each ShipToAddressRet1 As ShipToAddressRet In shipToAddressRetList
                    ' Passing True here, where the add request passes False, is the only
                    ' difference in how the two requests write ship-to entries.
                    ShipToAddressRet1.BuildXml_AddRq(True)
                Next

                ' The contact fields match the add request in content and order.
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                If CustomerTypeRef_ListID <> "" _
                Or CustomerTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerTypeRef", "", "", "")
                    If CustomerTypeRef_ListID <> "" Then .CreateElement("ListID", CustomerTypeRef_ListID)
                    If CustomerTypeRef_FullName <> "" _
                    And CustomerTypeRef_ListID = "" Then .CreateElement("FullName", CustomerTypeRef_FullName)
                    .EndAggregate("CustomerTypeRef")
                End If
                If TermsRef_ListID <> "" _
                Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" _
                    And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If SalesRepRef_ListID <> "" _
                Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" _
                    And SalesRepRef_ListID = "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' SalesTaxCodeRef follows SalesRepRef directly here because the update body has no
                ' OpenBalance or OpenBalanceDate.
                If SalesTaxCodeRef_ListID <> "" _
                Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" _
                    And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' This is the same split on the three flags as in the add request, so only one of
                ' the two tax groups is written.
                If Not (gQBAU) And Not (gQBCA) And Not (gQBUK) Then
                    If ItemSalesTaxRef_ListID <> "" _
                    Or ItemSalesTaxRef_FullName <> "" Then
                        .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                        If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                        If ItemSalesTaxRef_FullName <> "" _
                        And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                        .EndAggregate("ItemSalesTaxRef")
                    End If
                End If
                ' The complement of the test above, as in the add request.
                If gQBAU Or gQBCA Or gQBUK Then
                    If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                End If
                If ResaleNumber <> "" Then .CreateElement("ResaleNumber", ResaleNumber)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                ' CreditLimit is parsed as in the add request. Balance is never parsed in an
                ' update, so a Balance that does not parse cannot fail one.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                If PFDPaymentMethodRef_ListID <> "" _
                Or PFDPaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PreferredPaymentMethodRef", "", "", "")
                    If PFDPaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PFDPaymentMethodRef_ListID)
                    If PFDPaymentMethodRef_FullName <> "" _
                    And PFDPaymentMethodRef_ListID = "" Then .CreateElement("FullName", PFDPaymentMethodRef_FullName)
                    .EndAggregate("PreferredPaymentMethodRef")
                End If
                ' The card rules are identical to the add request, including the "0" test on the
                ' expiry fields.
                If Preferences.IsPersonalDataAccessAllowed Then
                    If ExpirationMonth <> "0" And
                        ExpirationYear <> "0" Then

                        If CreditCardNumber <> "" _
                        Or ExpirationMonth <> "" _
                        Or ExpirationYear <> "" _
                        Or NameOnCard <> "" _
                        Or CreditCardAddress <> "" _
                        Or CreditCardPostalCode <> "" Then

                            ' Each card element inside is written only when its field is
                            ' non-empty.
                            .OpenAggregateOnly("CreditCardInfo", "", "", "")
                            If CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CreditCardNumber)
                            ' The month and year are parsed as Int32, so a value such as "12a"
                            ' throws and ends the build through the handler.
                            If ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", Int32.Parse(ExpirationMonth, Globalization.NumberStyles.Integer))
                            If ExpirationYear <> "" Then .CreateElement("ExpirationYear", Int32.Parse(ExpirationYear, Globalization.NumberStyles.Integer))
                            If NameOnCard <> "" Then .CreateElement("NameOnCard", NameOnCard)
                            If CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CreditCardAddress)
                            If CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CreditCardPostalCode)
                            .EndAggregate("CreditCardInfo")

                        End If
                    End If
                End If
                ' JobStatus is written as loaded text, the same as in the add request.
                If JobStatus <> "" Then .CreateElement("JobStatus", JobStatus)
                ' Unlike the add request, the update request also skips a job date held as the
                ' text "0001-01-01 00:00:00", so that value never reaches QBFormatDate.
                If JobStartDate <> "" _
                And JobStartDate <> "0001-01-01 00:00:00" Then
                    ' A job date other than the skipped text still goes through QBFormatDate,
                    ' which is called twice and may drop the value.
                    If .QBFormatDate(JobStartDate) <> "" Then .CreateElement("JobStartDate", .QBFormatDate(JobStartDate))
                End If
                If JobProjectedEndDate <> "" _
                And JobProjectedEndDate <> "0001-01-01 00:00:00" Then
                    If .QBFormatDate(JobProjectedEndDate) <> "" Then .CreateElement("JobProjectedEndDate", .QBFormatDate(JobProjectedEndDate))
                End If
                If JobEndDate <> "" _
                And JobEndDate <> "0001-01-01 00:00:00" Then
                    If .QBFormatDate(JobEndDate) <> "" Then .CreateElement("JobEndDate", .QBFormatDate(JobEndDate))
                End If
                ' JobDesc and then JobTypeRef complete the job group, as in the add request.
                If JobDesc <> "" Then .CreateElement("JobDesc", JobDesc)
                If JobTypeRef_ListID <> "" _
                Or JobTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("JobTypeRef", "", "", "")
                    If JobTypeRef_ListID <> "" Then .CreateElement("ListID", JobTypeRef_ListID)
                    If JobTypeRef_FullName <> "" _
                    And JobTypeRef_ListID = "" Then .CreateElement("FullName", JobTypeRef_FullName)
                    .EndAggregate("JobTypeRef")
                End If
                ' Notes comes before the note entries, as in the add request.
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Additional notes
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                For Each AdditionalListLine As AdditionalNotesRet In additionalNotesRetList
                    ' Note entries use their update builder here, while the add request uses
                    ' BuildXml_AddRq.
                    AdditionalListLine.BuildXml_ModRq()
                Next
                ' PreferredDeliveryMethod must stay after the note loop to keep the same order as
                ' the add request.
                If PreferredDeliveryMethod <> "" Then .CreateElement("PreferredDeliveryMethod", PreferredDeliveryMethod)

                If PriceLevelRef_ListID <> "" _
                Or PriceLevelRef_FullName <> "" Then
                    .OpenAggregateOnly("PriceLevelRef", "", "", "")
                    If PriceLevelRef_ListID <> "" Then .CreateElement("ListID", PriceLevelRef_ListID)
                    If PriceLevelRef_FullName <> "" _
                    And PriceLevelRef_ListID = "" Then .CreateElement("FullName", PriceLevelRef_FullName)
                    .EndAggregate("PriceLevelRef")
                End If
                ' TaxRegistrationNumber is written only under the same flag test as
                ' SalesTaxCountry.
                If gQBAU Or gQBCA Or gQBUK Then
                    If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                End If
                ' CurrencyRef ends the update body and here follows TaxRegistrationNumber
                ' directly.
                If CurrencyRef_ListID <> "" _
                Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" _
                    And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If

            End With


            ' An empty string means the whole body was written without an exception.
            Return ""

        Catch ex As Exception
            ' The log and error entries name this method BuildXml_ModRq, with the underscore.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' As with the add builder, the partial body stays in gXmlBuilder and only the message
            ' reports the failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reorders shipToAddressRetList by SeqNum ascending, then moves every record with SeqNum -1 to
    ''' the end. The -1 records keep their relative order because LINQ Order By is a stable sort.
    ''' Example: SeqNum values 3, -1, 1, -1 come out as 1, 3, -1, -1. Only -1 is treated as
    ''' unnumbered, so other negatives such as -2 sort ahead of 1 and stay at the front.
    ''' </summary>
    Private Sub SortshipToAddressRetBySeqNum()
        ' A failure leaves the field in whatever state it had reached: the original list if the
        ' query failed, or a partly filled new list if a copy loop failed.
        Try
            ' oSortRecords is a separate list, so pointing the field at a new list below does not
            ' empty this sorted copy.
            Dim oSortRecords As List(Of ShipToAddressRet)
            'sort according to record number
            oSortRecords = (From shipToAddressRet In shipToAddressRetList Order By shipToAddressRet.SeqNum Ascending).ToList
            ' The field gets a new list rather than being cleared in place. Any reference to the
            ' old list taken elsewhere keeps the unsorted order and no longer sees records added
            ' to this customer.
            shipToAddressRetList = New List(Of ShipToAddressRet)
            For Each Record As ShipToAddressRet In oSortRecords
                ' First pass over the sorted copy. For SeqNum values 3, -1, 1, -1 the copy reads
                ' -1, -1, 1, 3, and this pass adds 1 and then 3.
                If Record.SeqNum <> -1 Then shipToAddressRetList.Add(Record)
            Next
            ' This second pass over the same sorted copy appends the -1 records, so the numbered
            ' block always comes first however many -1 entries there are.
            For Each Record As ShipToAddressRet In oSortRecords
                ' Second pass. It adds the two -1 records, giving the final order 1, 3, -1, -1.
                If Record.SeqNum = -1 Then shipToAddressRetList.Add(Record)
            Next

        Catch ex As Exception
            ' The error is recorded and the sort returns normally, so the builder that called it
            ' goes on and writes the list as the field now holds it.
            glog.LogEntry(gError, ex.Message & ". Method: SortshipToAddressRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortshipToAddressRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same ordering rule as SortshipToAddressRetBySeqNum to contactsRetList: ascending
    ''' SeqNum, then the SeqNum -1 records appended in their original order. The field is replaced
    ''' with a new list.
    ''' </summary>
    Private Sub SortContactsRetBySeqNum()
        ' Fails the same way as SortshipToAddressRetBySeqNum: an exception can leave
        ' contactsRetList partly filled.
        Try
            Dim oSortRecords As List(Of ContactsRet)
            'sort according to record number
            oSortRecords = (From ContactsRet In contactsRetList Order By ContactsRet.SeqNum Ascending).ToList
            ' The field now points to an empty list until the two passes below refill it from the
            ' sorted copy.
            contactsRetList = New List(Of ContactsRet)
            For Each Record As ContactsRet In oSortRecords
                ' First pass: the numbered records, in ascending SeqNum order.
                If Record.SeqNum <> -1 Then contactsRetList.Add(Record)
            Next
            For Each Record As ContactsRet In oSortRecords
                ' Second pass: the -1 records, in the order they had in the sorted copy.
                If Record.SeqNum = -1 Then contactsRetList.Add(Record)
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortContactsRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortContactsRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same ordering rule to additionalContactList: ascending SeqNum, then the -1
    ''' records last in their original order. The field is replaced with a new list.
    ''' </summary>
    Private Sub SortAdditionalContactRetBySeqNum()
        ' An exception can leave additionalContactList partly filled, which changes the count both
        ' check functions compare against 8.
        Try
            Dim oSortRecords As List(Of AdditionalContact)
            'sort according to record number
            oSortRecords = (From AdditionalContact In additionalContactList Order By AdditionalContact.SeqNum Ascending).ToList
            ' The field is replaced here, so a list reference taken before this call no longer
            ' matches the field.
            additionalContactList = New List(Of AdditionalContact)
            For Each Record As AdditionalContact In oSortRecords
                ' First pass: the numbered contacts, in ascending SeqNum order.
                If Record.SeqNum <> -1 Then additionalContactList.Add(Record)
            Next
            For Each Record As AdditionalContact In oSortRecords
                ' Second pass: the -1 contacts are appended, so they always end up last.
                If Record.SeqNum = -1 Then additionalContactList.Add(Record)
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalContactRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortAdditionalContactRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same ordering rule to additionalNotesRetList. Both builders call it when
    ''' gSortRecordsBySeqNum is set, so building a request permanently reorders the stored list.
    ''' </summary>
    Private Sub SortAdditionalNotesRetBySeqNum()
        ' Both builders call this before their note loop. A failure here leaves the list partly
        ' rebuilt, and the loop then writes only the entries copied so far.
        Try
            Dim oSortRecords As List(Of AdditionalNotesRet)
            'sort according to record number
            oSortRecords = (From AdditionalNotesRet In additionalNotesRetList Order By AdditionalNotesRet.SeqNum Ascending).ToList
            ' The field is replaced here, so the builder's For Each that follows reads this new
            ' list.
            additionalNotesRetList = New List(Of AdditionalNotesRet)
            For Each Record As AdditionalNotesRet In oSortRecords
                ' First pass: the numbered notes, in ascending SeqNum order.
                If Record.SeqNum <> -1 Then additionalNotesRetList.Add(Record)
            Next
            For Each Record As AdditionalNotesRet In oSortRecords
                ' Second pass: the -1 notes, appended after every numbered one.
                If Record.SeqNum = -1 Then additionalNotesRetList.Add(Record)
            Next

        Catch ex As Exception
            ' The failure is logged and recorded under gIDKEYUpdating, and the calling builder
            ' then carries on with the next element.
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalNotesRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortAdditionalNotesRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

End Class
