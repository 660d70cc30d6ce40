Option Strict Off
Option Explicit On

Imports System.Xml
Imports SDKDB10

Partial Public Class SalesReceipts

#Region "HELPERS"
    ''' <summary>
    ''' Builds one SalesReceipt from a SalesReceiptRet node and appends it to _salesReceiptList. The
    ''' record gets the header fields, the item lines, the line groups with their own lines, and the
    ''' custom fields. Any element missing from the XML leaves the matching property at the value a
    ''' new record starts with.
    ''' </summary>
    Private Sub WalkSalesReceiptRet(ByVal SalesReceiptRet As XmlNode, _
                                    ByVal _salesReceiptList As List(Of SalesReceipt))
        ' Every failure inside is caught here, so one bad receipt does not stop the caller from
        ' walking the rest.
        Try

            ' gCancel is checked only once, on entry. Setting it while a receipt is being read
            ' does not stop that receipt; it only stops the next call.
            If gCancel Then Exit Sub
            ' A missing node returns at once. Nothing is added, logged or recorded as an error.
            If SalesReceiptRet Is Nothing Then Exit Sub

            ' A new record is made for every call, so no values from an earlier receipt can carry
            ' over.
            Dim r As New SalesReceipt
            With r

                ''record
                If Not SalesReceiptRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = SalesReceiptRet.SelectSingleNode("./TxnID").InnerText
                ' Date texts pass through DateTimeFromQBToDB before they are stored; TxnDate, DueDate and
                ' ShipDate below do the same. Each path is searched twice, once in the test and
                ' once in the read, so both copies must be changed together.
                If Not SalesReceiptRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./TimeCreated").InnerText)
                ' TimeModified is read independently of TimeCreated, so a receipt can end up with
                ' one set and the other left at its starting value. Nothing here compares the two
                ' or requires TimeModified to be later.
                If Not SalesReceiptRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./TimeModified").InnerText)
                ' If an element appears more than once, SelectSingleNode returns the first match,
                ' so only the first value is kept.
                If Not SalesReceiptRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = SalesReceiptRet.SelectSingleNode("./EditSequence").InnerText
                ' TxnNumber is stored from its text with no check against RefNumber or TxnID. An
                ' element that is present but empty still assigns the empty string that InnerText
                ' returns. Only an absent element leaves the property untouched.
                If Not SalesReceiptRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = SalesReceiptRet.SelectSingleNode("./TxnNumber").InnerText
                ' The outer test only skips the child lookups when the Ref is absent. Each child
                ' still has its own test, so a Ref that holds only FullName sets FullName and
                ' leaves ListID unchanged.
                If Not SalesReceiptRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    ' An element written as an empty ListID is found, so it sets
                    ' CustomerRef_ListID to the empty string. Only a missing ListID keeps the
                    ' starting value, and later code that tells "absent" from "blank" depends on
                    ' this difference.
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    ' InnerText joins the text of the element and all its descendants. For a leaf
                    ' element such as FullName that is just its own text, so a value of
                    ' "Smith:Jobs" is stored exactly as written, colon included.
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                ' The receipt's ClassRef is kept only on the receipt. Item lines read their own
                ' ClassRef from their own node further down, and a line without one does not
                ' inherit this value.
                If Not SalesReceiptRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    ' ListID and FullName are stored side by side. Nothing here checks that they
                    ' name the same class, so a mismatched pair in the XML is kept as is.
                    If Not SalesReceiptRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = SalesReceiptRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = SalesReceiptRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                ' TemplateRef follows the same two-level test as the other Refs. An empty
                ' TemplateRef element with no children passes the outer test but sets nothing.
                If Not SalesReceiptRet.SelectSingleNode("./TemplateRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then .TemplateRef_ListID = SalesReceiptRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then .TemplateRef_FullName = SalesReceiptRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                ' TxnDate goes through the same date conversion as the timestamps. DueDate and
                ' ShipDate are read separately further down, so any of the three can be present
                ' without the others.
                If Not SalesReceiptRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./TxnDate").InnerText)
                ' RefNumber is kept as text. A value such as "00123" is assigned directly from
                ' InnerText, so if the property is a String the leading zeros are preserved.
                If Not SalesReceiptRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = SalesReceiptRet.SelectSingleNode("./RefNumber").InnerText
                ' Address parts are read one by one. A BillAddress with only some parts present
                ' leaves the others at their starting values.
                If Not SalesReceiptRet.SelectSingleNode("./BillAddress") Is Nothing Then
                    ' The five address lines map one to one by number: Addr1 to BillAddress_Addr1
                    ' through Addr5 to BillAddress_Addr5. A block holding Addr1 and Addr3 sets
                    ' those two properties and leaves Addr2 at its starting value, with no
                    ' shifting to close the gap.
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Addr1") Is Nothing Then .BillAddress_Addr1 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Addr2") Is Nothing Then .BillAddress_Addr2 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Addr3") Is Nothing Then .BillAddress_Addr3 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Addr4") Is Nothing Then .BillAddress_Addr4 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Addr5") Is Nothing Then .BillAddress_Addr5 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    ' City, State, PostalCode and Country are stored as separate properties and
                    ' are never joined with the Addr lines. A postal code such as "02134" is
                    ' assigned directly from InnerText, so if the property is a String its leading
                    ' zero is kept.
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/City") Is Nothing Then .BillAddress_City = SalesReceiptRet.SelectSingleNode("./BillAddress/City").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/State") Is Nothing Then .BillAddress_State = SalesReceiptRet.SelectSingleNode("./BillAddress/State").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/PostalCode") Is Nothing Then .BillAddress_PostalCode = SalesReceiptRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Country") Is Nothing Then .BillAddress_Country = SalesReceiptRet.SelectSingleNode("./BillAddress/Country").InnerText
                    ' Note is the last child read from BillAddress. Its text goes into
                    ' BillAddress_Note on its own and is not merged into any Addr line.
                    If Not SalesReceiptRet.SelectSingleNode("./BillAddress/Note") Is Nothing Then .BillAddress_Note = SalesReceiptRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                ' Ship address parts follow the same rule as the bill address. One address block
                ' being absent does not affect the other.
                If Not SalesReceiptRet.SelectSingleNode("./ShipAddress") Is Nothing Then
                    ' ShipAddress_Addr1 to ShipAddress_Addr5 map by number in the same way as the
                    ' bill lines. Nothing here copies bill values into ship values when
                    ' ShipAddress is absent, so those properties stay at their starting values.
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then .ShipAddress_Addr1 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then .ShipAddress_Addr2 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then .ShipAddress_Addr3 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then .ShipAddress_Addr4 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then .ShipAddress_Addr5 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then .ShipAddress_City = SalesReceiptRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then .ShipAddress_State = SalesReceiptRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then .ShipAddress_PostalCode = SalesReceiptRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then .ShipAddress_Country = SalesReceiptRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    ' ShipAddress_Note closes the ship block. Every child is searched by a full
                    ' path from the receipt node, so moving these lines within the block does not
                    ' change which values are read.
                    If Not SalesReceiptRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then .ShipAddress_Note = SalesReceiptRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' Flags are stored from their raw text, and the same run-time conversion rule as
                ' for the amounts applies.
                If Not SalesReceiptRet.SelectSingleNode("./IsPending") Is Nothing Then .IsPending = SalesReceiptRet.SelectSingleNode("./IsPending").InnerText
                ' CheckNumber is stored from its text regardless of PaymentMethodRef. A receipt
                ' paid by card can still carry a CheckNumber if the XML holds one.
                If Not SalesReceiptRet.SelectSingleNode("./CheckNumber") Is Nothing Then .CheckNumber = SalesReceiptRet.SelectSingleNode("./CheckNumber").InnerText
                ' PaymentMethodRef is read apart from CreditCardTxnInfo. Nothing here requires a
                ' card block when the payment method names a card, or the reverse.
                If Not SalesReceiptRet.SelectSingleNode("./PaymentMethodRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/ListID") Is Nothing Then .PaymentMethodRef_ListID = SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/FullName") Is Nothing Then .PaymentMethodRef_FullName = SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If
                ' DueDate is converted like the other receipt dates. When the element is missing
                ' the property keeps its starting value, and TxnDate is not copied into it.
                If Not SalesReceiptRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./DueDate").InnerText)
                If Not SalesReceiptRet.SelectSingleNode("./SalesRepRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = SalesReceiptRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = SalesReceiptRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                ' ShipDate is converted with the same helper as TxnDate and DueDate. It is read
                ' after SalesRepRef, but no value depends on another, so the order only matters
                ' for reading.
                If Not SalesReceiptRet.SelectSingleNode("./ShipDate") Is Nothing Then .ShipDate = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./ShipDate").InnerText)
                If Not SalesReceiptRet.SelectSingleNode("./ShipMethodRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./ShipMethodRef/ListID") Is Nothing Then .ShipMethodRef_ListID = SalesReceiptRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ShipMethodRef/FullName") Is Nothing Then .ShipMethodRef_FullName = SalesReceiptRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If
                ' FOB is free text stored as read. No list lookup or reference pair exists for it,
                ' unlike ShipMethodRef just above.
                If Not SalesReceiptRet.SelectSingleNode("./FOB") Is Nothing Then .FOB = SalesReceiptRet.SelectSingleNode("./FOB").InnerText
                ' The text goes straight into the property. With Option Strict Off, a property
                ' that is not a String gets the text converted at run time. Text that cannot
                ' convert throws, and the Catch then drops the whole receipt, not just this field.
                If Not SalesReceiptRet.SelectSingleNode("./Subtotal") Is Nothing Then .Subtotal = SalesReceiptRet.SelectSingleNode("./Subtotal").InnerText
                ' ItemSalesTaxRef names the tax item for the whole receipt. Its ListID and
                ' FullName are stored apart from each line's SalesTaxCodeRef, which is read per
                ' line below.
                If Not SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then .ItemSalesTaxRef_ListID = SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then .ItemSalesTaxRef_FullName = SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                ' SalesTaxPercentage is stored as read. A text of "8.25" is not divided by 100
                ' here, so the property holds 8.25 and not 0.0825 once converted.
                If Not SalesReceiptRet.SelectSingleNode("./SalesTaxPercentage") Is Nothing Then .SalesTaxPercentage = SalesReceiptRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                ' SalesTaxTotal is taken straight from the XML and not worked out from Subtotal
                ' and SalesTaxPercentage. With Subtotal 100 and percentage 8.25, the stored total
                ' is whatever the element says, even if that differs from 8.25.
                If Not SalesReceiptRet.SelectSingleNode("./SalesTaxTotal") Is Nothing Then .SalesTaxTotal = SalesReceiptRet.SelectSingleNode("./SalesTaxTotal").InnerText
                ' TotalAmount is read from the XML, not summed from Subtotal and SalesTaxTotal. An
                ' element that is present but empty gives the empty string, and under Option
                ' Strict Off turning "" into a number throws, which drops the whole receipt.
                If Not SalesReceiptRet.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = SalesReceiptRet.SelectSingleNode("./TotalAmount").InnerText
                ' CurrencyRef is read as a ListID and FullName pair. No amount on this receipt is
                ' converted using it here.
                If Not SalesReceiptRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = SalesReceiptRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = SalesReceiptRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' The exchange rate and the home-currency total are stored as read. Nothing here
                ' checks them against TotalAmount.
                If Not SalesReceiptRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = SalesReceiptRet.SelectSingleNode("./ExchangeRate").InnerText
                ' TotalAmountInHomeCurrency is kept beside TotalAmount and ExchangeRate. A receipt
                ' with rate 1.25 and total 100 is not checked against a home total of 125; each
                ' value is the element's own text.
                If Not SalesReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then .TotalAmountInHomeCurrency = SalesReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                ' Memo text is stored in full, line breaks included, because InnerText does not
                ' trim or collapse whitespace inside the element.
                If Not SalesReceiptRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = SalesReceiptRet.SelectSingleNode("./Memo").InnerText
                ' CustomerMsgRef names a message list entry. Only its ListID and FullName are
                ' stored; the message text itself is not fetched here.
                If Not SalesReceiptRet.SelectSingleNode("./CustomerMsgRef") Is Nothing Then
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/ListID") Is Nothing Then .CustomerMsgRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/FullName") Is Nothing Then .CustomerMsgRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                ' IsToBePrinted is assigned from text. If the property is Boolean, VB's run-time
                ' conversion turns "true" into True and "false" into False, while text it cannot
                ' read as a Boolean or a number throws and drops the receipt.
                If Not SalesReceiptRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then .IsToBePrinted = SalesReceiptRet.SelectSingleNode("./IsToBePrinted").InnerText
                ' IsToBeEmailed is read on its own. Nothing here stops both IsToBePrinted and
                ' IsToBeEmailed from being true together.
                If Not SalesReceiptRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then .IsToBeEmailed = SalesReceiptRet.SelectSingleNode("./IsToBeEmailed").InnerText
                ' IsTaxIncluded is stored as read and is not used to adjust Subtotal,
                ' SalesTaxTotal or any line Amount in this method.
                If Not SalesReceiptRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then .IsTaxIncluded = SalesReceiptRet.SelectSingleNode("./IsTaxIncluded").InnerText
                ' The outer test checks the element under its full XML name. The two children
                ' inside it are searched by full paths as well, so each one is found or missed on
                ' its own.
                If Not SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef") Is Nothing Then
                    ' The element is CustomerSalesTaxCodeRef, but the properties use the
                    ' CustSalesTaxCodeRef_ prefix. Search by the property name when tracing this
                    ' value.
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") Is Nothing Then .CustSalesTaxCodeRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    ' FullName goes to CustSalesTaxCodeRef_FullName. This receipt-level code is
                    ' kept apart from each line's SalesTaxCodeRef, and neither value fills the
                    ' other.
                    If Not SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") Is Nothing Then .CustSalesTaxCodeRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                ' DepositToAccountRef is read as the same ListID and FullName pair as the other
                ' Refs. Either child can be present without the other.
                If Not SalesReceiptRet.SelectSingleNode("./DepositToAccountRef") Is Nothing Then
                    ' ListID is set only when its element exists. An account named only by
                    ' FullName leaves DepositToAccountRef_ListID at its starting value.
                    If Not SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/ListID") Is Nothing Then .DepositToAccountRef_ListID = SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    If Not SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/FullName") Is Nothing Then .DepositToAccountRef_FullName = SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                End If
                ' Card data is read in two independent parts, and either one can be absent without
                ' affecting the other. CreditCardTxnInputInfo children go to the CCTII_ properties
                ' and CreditCardTxnResultInfo children go to the CCTRI_ properties.
                If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo") Is Nothing Then
                    ' The input part is tested for on its own inside CreditCardTxnInfo. A card
                    ' block that holds only result info skips all nine CCTII_ assignments.
                    If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") Is Nothing Then
                        ' The card number text is stored exactly as it appears in the element,
                        ' with no change to its form in this method.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") Is Nothing Then .CCTII_CreditCardNumber = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        ' Expiration month and year are separate elements and separate properties.
                        ' A month of "7" and a year of "2030" stay two values and are never joined
                        ' into one date here.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") Is Nothing Then .CCTII_ExpirationMonth = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") Is Nothing Then .CCTII_ExpirationYear = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        ' NameOnCard, CreditCardAddress and CreditCardPostalCode are each read
                        ' independently, so any subset of them may be set.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") Is Nothing Then .CCTII_NameOnCard = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") Is Nothing Then .CCTII_CreditCardAddress = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") Is Nothing Then .CCTII_CreditCardPostalCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") Is Nothing Then .CCTII_CommercialCardCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        ' TransactionMode and CreditCardTxnType are stored from their text. No
                        ' check of allowed values is made in this method.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") Is Nothing Then .CCTII_TransactionMode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") Is Nothing Then .CCTII_CreditCardTxnType = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                    End If
                    ' The result part is tested apart from the input part. A card block holding
                    ' both sets the CCTII_ and the CCTRI_ properties on the same receipt.
                    If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") Is Nothing Then
                        ' ResultCode is stored as read, and nothing in this method reads it back.
                        ' A non-zero or failing code does not stop the receipt from being added.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") Is Nothing Then .CCTRI_ResultCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") Is Nothing Then .CCTRI_ResultMessage = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") Is Nothing Then .CCTRI_CreditCardTransID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        ' MerchantAccountNumber is kept as text alongside CreditCardTransID.
                        ' Neither is used as a key for the receipt or its lines.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") Is Nothing Then .CCTRI_MerchantAccountNumber = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") Is Nothing Then .CCTRI_AuthorizationCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        ' AVSStreet, AVSZip and CardSecurityCodeMatch are three separate match
                        ' results. Each one is copied as its own text and none is combined with
                        ' the others.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") Is Nothing Then .CCTRI_AVSStreet = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") Is Nothing Then .CCTRI_AVSZip = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") Is Nothing Then .CCTRI_CardSecurityCodeMatch = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        ' ReconBatchID and PaymentGroupingCode are stored independently. Receipts
                        ' that share a batch are not linked to each other here.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") Is Nothing Then .CCTRI_ReconBatchID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") Is Nothing Then .CCTRI_PaymentGroupingCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") Is Nothing Then .CCTRI_PaymentStatus = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        ' Of the card result fields read here, only TxnAuthorizationTime passes
                        ' through DateTimeFromQBToDB.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") Is Nothing Then .CCTRI_TxnAuthorizationTime = DateTimeFromQBToDB(SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText)
                        ' TxnAuthorizationStamp is stored as read, unlike TxnAuthorizationTime
                        ' just above. Its text is not passed through DateTimeFromQBToDB.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") Is Nothing Then .CCTRI_TxnAuthorizationStamp = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        ' ClientTransID is the last card result field read at receipt level. After
                        ' it the method returns to receipt-level elements.
                        If Not SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") Is Nothing Then .CCTRI_ClientTransID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                    End If
                End If
                ' Other is free text stored as read. It is the receipt's own field, distinct from
                ' Other1 and Other2 on the lines.
                If Not SalesReceiptRet.SelectSingleNode("./Other") Is Nothing Then .Other = SalesReceiptRet.SelectSingleNode("./Other").InnerText
                ' ExternalGUID is copied as text. No format check is made here, so text that does
                ' not parse as a GUID is stored unchanged if the property is a String.
                If Not SalesReceiptRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = SalesReceiptRet.SelectSingleNode("./ExternalGUID").InnerText
                ' Every DataExtRet child is passed on, not just the first. Receipt custom fields
                ' are mapped by TableNameQB, while lines and groups below use "Item". Up to
                ' fifteen slots are available.
                Dim qbNodeList As XmlNodeList = SalesReceiptRet.SelectNodes("./DataExtRet")
                ' The call is skipped only when the list is Nothing. An empty list is still passed
                ' on.
                If Not qbNodeList Is Nothing Then
                    ' The fifteen custom-field properties are passed in slot order, CustomField1
                    ' first and CustomField15 last. TableNameQB is the same member the Catch uses
                    ' when recording an error, so the receipt's fields and its errors are filed
                    ' under one name.
                    SetCustomFieldByTableNameQB(TableNameQB, qbNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, _
                                                .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                'items
                Dim ItemsQBNodeList As XmlNodeList = SalesReceiptRet.SelectNodes("./SalesReceiptLineRet")
                ' Paths starting with "./" match only direct children. Lines that sit inside a
                ' SalesReceiptLineGroupRet are not picked up here; they are read with their group
                ' below and never land in this list twice. With no item lines the count is 0, the
                ' upper bound is -1, and the loop body does not run.
                If Not ItemsQBNodeList Is Nothing Then
                    ' Starting index at 0 has no effect on the loop, because the For statement
                    ' sets index to 0 itself.
                    Dim index As Integer = 0
                    ' lineRet is declared once outside the loop. Each pass then points it at a new
                    ' object, so the objects already added to the list are not changed.
                    Dim lineRet As SalesReceiptLineRet
                    ' VB evaluates the For bounds once, before the first pass. A list of three
                    ' nodes runs index through 0, 1 and 2.
                    For index = 0 To ItemsQBNodeList.Count - 1
                        ' A new line object is made on every pass. Fields are set only when their
                        ' element exists, so a reused object would carry the previous line's
                        ' values into any line that lacks those elements.
                        lineRet = New SalesReceiptLineRet

                        ' Item(index) stays within range because index never passes Count - 1.
                        ' iNode is the line's own element, and every search below is relative to
                        ' it.
                        Dim iNode As XmlNode = ItemsQBNodeList.Item(index)

                        ' Inside this With, a leading dot refers to the line and not to the
                        ' receipt, so the receipt is named as r wherever the line needs its
                        ' values.
                        With lineRet
                            ''record
                            If Not iNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = iNode.SelectSingleNode("./TxnLineID").InnerText
                            ' The line's ItemRef gets the same outer and inner tests as the
                            ' receipt's Refs. A line with no ItemRef leaves both ItemRef
                            ' properties at their starting values.
                            If Not iNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = iNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = iNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            ' Desc is stored as read. A description-only line with no ItemRef is
                            ' still added like any other line.
                            If Not iNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = iNode.SelectSingleNode("./Desc").InnerText
                            ' Quantity, Rate and RatePercent are stored as read. Nothing here
                            ' computes Amount from them, so Amount is whatever the XML holds.
                            If Not iNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = iNode.SelectSingleNode("./Quantity").InnerText
                            ' UnitOfMeasure is stored as text. Quantity is not scaled by it here,
                            ' so a Quantity of 2 with a unit of "Box" stays 2.
                            If Not iNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = iNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            ' OverrideUOMSetRef is stored beside UnitOfMeasure, and neither one is
                            ' checked against the other.
                            If Not iNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = iNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = iNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' Rate and RatePercent are read independently. If the XML held both,
                            ' both would be set, because nothing here chooses one over the other.
                            If Not iNode.SelectSingleNode("./Rate") Is Nothing Then .Rate = iNode.SelectSingleNode("./Rate").InnerText
                            If Not iNode.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = iNode.SelectSingleNode("./RatePercent").InnerText
                            ' The line's ClassRef comes only from this line's node. The
                            ' receipt-level ClassRef read earlier is not used as a fallback.
                            If Not iNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = iNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = iNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If Not iNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = iNode.SelectSingleNode("./Amount").InnerText
                            ' TaxAmount is stored as read, separately from Amount. The receipt's
                            ' SalesTaxTotal is not built from the lines' TaxAmount values.
                            If Not iNode.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = iNode.SelectSingleNode("./TaxAmount").InnerText
                            If Not iNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                ' The element is InventorySiteRef, but the properties use the
                                ' InvSiteRef_ prefix; the site location below uses InvSiteLocRef_.
                                If Not iNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = iNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                ' FullName of the site goes to InvSiteRef_FullName. Either child
                                ' can be missing without affecting the other.
                                If Not iNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = iNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            ' The site location is read apart from the site. A line can set
                            ' InvSiteLocRef_ properties even when it has no InventorySiteRef.
                            If Not iNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = iNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = iNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber and LotNumber are read independently. A line carrying
                            ' both stores both, and nothing here checks them against Quantity.
                            If Not iNode.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = iNode.SelectSingleNode("./SerialNumber").InnerText
                            If Not iNode.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = iNode.SelectSingleNode("./LotNumber").InnerText
                            ' ServiceDate is assigned from its raw text and does not pass through
                            ' DateTimeFromQBToDB, unlike the receipt's TxnDate. Any conversion
                            ' happens only at run time through the property's own type.
                            If Not iNode.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = iNode.SelectSingleNode("./ServiceDate").InnerText
                            ' The line's SalesTaxCodeRef is separate from the receipt's
                            ' CustomerSalesTaxCodeRef. A line without one keeps its starting
                            ' values and does not pick up the receipt's code.
                            If Not iNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = iNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = iNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            ' Other1 and Other2 are the line's two free-text fields and are stored
                            ' independently of the receipt's Other.
                            If Not iNode.SelectSingleNode("./Other1") Is Nothing Then .Other1 = iNode.SelectSingleNode("./Other1").InnerText
                            If Not iNode.SelectSingleNode("./Other2") Is Nothing Then .Other2 = iNode.SelectSingleNode("./Other2").InnerText
                            ' A line can carry its own card details. They are stored on the line
                            ' under the same CCTII_ and CCTRI_ names the receipt uses.
                            If Not iNode.SelectSingleNode("./CreditCardTxnInfo") Is Nothing Then
                                ' The card input part is tested relative to the line's node, so a
                                ' receipt-level card block never sets these line properties.
                                If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") Is Nothing Then
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") Is Nothing Then .CCTII_CreditCardNumber = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") Is Nothing Then .CCTII_ExpirationMonth = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") Is Nothing Then .CCTII_ExpirationYear = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") Is Nothing Then .CCTII_NameOnCard = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") Is Nothing Then .CCTII_CreditCardAddress = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") Is Nothing Then .CCTII_CreditCardPostalCode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") Is Nothing Then .CCTII_CommercialCardCode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") Is Nothing Then .CCTII_TransactionMode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") Is Nothing Then .CCTII_CreditCardTxnType = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                End If
                                ' The result part of a line's card block is tested apart from its
                                ' input part, exactly as it is for the receipt.
                                If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") Is Nothing Then
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") Is Nothing Then .CCTRI_ResultCode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") Is Nothing Then .CCTRI_ResultMessage = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") Is Nothing Then .CCTRI_CreditCardTransID = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") Is Nothing Then .CCTRI_MerchantAccountNumber = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") Is Nothing Then .CCTRI_AuthorizationCode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") Is Nothing Then .CCTRI_AVSStreet = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") Is Nothing Then .CCTRI_AVSZip = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") Is Nothing Then .CCTRI_CardSecurityCodeMatch = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") Is Nothing Then .CCTRI_ReconBatchID = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") Is Nothing Then .CCTRI_PaymentGroupingCode = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") Is Nothing Then .CCTRI_PaymentStatus = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                    ' On a line, TxnAuthorizationTime is assigned from its raw
                                    ' text. Unlike the receipt-level value it does not pass
                                    ' through DateTimeFromQBToDB.
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") Is Nothing Then .CCTRI_TxnAuthorizationTime = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") Is Nothing Then .CCTRI_TxnAuthorizationStamp = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                    If Not iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") Is Nothing Then .CCTRI_ClientTransID = iNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                End If
                            End If

                            ' Only DataExtRet elements directly under this line are selected. A
                            ' line with none gives an empty list, which is still passed on.
                            Dim iNodeList As XmlNodeList = iNode.SelectNodes("./DataExtRet")
                            ' The test skips the call only when the list is Nothing, so an empty
                            ' list still reaches SetCustomFieldByTableNameQB.
                            If Not iNodeList Is Nothing Then
                                ' Item lines map their custom fields under "Item", not
                                ' TableNameQB, so they follow the item mapping rather than the
                                ' receipt's.
                                SetCustomFieldByTableNameQB("Item", iNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, _
                                                            .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If

                        End With

                        ' Each line is tied to its receipt by TxnID, read at the start of this
                        ' method, so that read must stay before the line loops. A receipt with no
                        ' TxnID element gives its lines the starting TxnID value of a new record.
                        lineRet.PARENT_IDKEY = r.TxnID
                        ' SeqNum is 1-based and follows document order, so the third
                        ' SalesReceiptLineRet gets 3. Item lines and groups are counted
                        ' separately, so a line and a group can both have SeqNum 1.
                        lineRet.SeqNum = index + 1
                        ' Lines are added in document order, so a line's position in the list
                        ' equals SeqNum - 1.
                        r.salesReceiptLineRetList.Add(lineRet)
                    Next
                End If


                'group items
                Dim groupItemsQBNodeList As XmlNodeList = SalesReceiptRet.SelectNodes("./SalesReceiptLineGroupRet")
                ' Groups are read after the plain lines. Each group becomes its own record with
                ' its own line list and is not merged into salesReceiptLineRetList.
                If Not groupItemsQBNodeList Is Nothing Then
                    ' As with the item-line loop, the For statement resets index, so this starting
                    ' value has no effect.
                    Dim index As Integer = 0
                    ' groupRet is assigned a fresh object on every pass. The groups already added
                    ' keep their own objects.
                    Dim groupRet As SalesReceiptLineGroupRet
                    ' The group count is fixed when the loop begins. With no groups the upper
                    ' bound is -1 and the body never runs.
                    For index = 0 To groupItemsQBNodeList.Count - 1
                        ' A new group object on every pass, for the same reason as the item lines:
                        ' a group without some element must not inherit the previous group's value
                        ' for it.
                        groupRet = New SalesReceiptLineGroupRet

                        ' iNode is reused as a name here, but it is a new local inside this loop
                        ' and refers to the group's element, not to an item line.
                        Dim iNode As XmlNode = groupItemsQBNodeList.Item(index)

                        ' Inside this With, dots refer to the group. The nested line With further
                        ' down switches them to the group line until its End With.
                        With groupRet
                            ''record
                            If Not iNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = iNode.SelectSingleNode("./TxnLineID").InnerText
                            ' Groups carry ItemGroupRef and store it under ItemGroupRef_ names. No
                            ' ItemRef is read at group level.
                            If Not iNode.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then .ItemGroupRef_ListID = iNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then .ItemGroupRef_FullName = iNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            ' The group's Desc is stored apart from the Desc of each of its lines.
                            If Not iNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = iNode.SelectSingleNode("./Desc").InnerText
                            ' The group's Quantity is stored as read. Its lines' quantities are
                            ' not multiplied by it in this method.
                            If Not iNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = iNode.SelectSingleNode("./Quantity").InnerText
                            If Not iNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = iNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            ' The group's OverrideUOMSetRef is read only from the group node, and
                            ' its lines read their own values separately.
                            If Not iNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                If Not iNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = iNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If Not iNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = iNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' IsPrintItemsInGroup is stored from its text, with the same run-time
                            ' conversion as the receipt flags. Its lines are read and added
                            ' whatever its value is.
                            If Not iNode.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then .IsPrintItemsInGroup = iNode.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            ' The group's TotalAmount is taken from the XML, not summed from the
                            ' lines read below.
                            If Not iNode.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = iNode.SelectSingleNode("./TotalAmount").InnerText
                            ' The group's ServiceDate is assigned from its raw text, without
                            ' DateTimeFromQBToDB.
                            If Not iNode.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = iNode.SelectSingleNode("./ServiceDate").InnerText

                            ' Only DataExtRet elements directly under the group are selected.
                            ' Those inside the group's lines are read with each line.
                            Dim iNodeList As XmlNodeList = iNode.SelectNodes("./DataExtRet")
                            ' An empty list still reaches the call, because only Nothing skips it.
                            If Not iNodeList Is Nothing Then
                                ' Groups also map their custom fields under "Item".
                                SetCustomFieldByTableNameQB("Item", iNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, _
                                                            .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If

                            'items
                            Dim groupLinesQBNodeList As XmlNodeList = iNode.SelectNodes("./SalesReceiptLineRet")
                            ' Only the direct SalesReceiptLineRet children of this group are read.
                            ' They go into the group's own list, not into the receipt's top-level
                            ' line list.
                            If Not groupLinesQBNodeList Is Nothing Then
                                ' index2 is a separate counter, so the outer index is untouched
                                ' and the group's SeqNum stays correct.
                                Dim index2 As Integer = 0
                                Dim groupLineRet As SalesReceiptLineRet
                                ' The bound is fixed when the loop starts. A group with no lines
                                ' runs zero passes and is still added with an empty list.
                                For index2 = 0 To groupLinesQBNodeList.Count - 1

                                    ' A new group line on every pass, so a line missing an element
                                    ' never keeps the value from the line before it in the same
                                    ' group.
                                    groupLineRet = New SalesReceiptLineRet

                                    ' iNode2 is relative to the group's element, so every search
                                    ' below reads only from this group line.
                                    Dim iNode2 As XmlNode = groupLinesQBNodeList.Item(index2)

                                    ' This With is nested inside With groupRet. Until its End With,
                                    ' every leading dot refers to the group line groupLineRet, not to the
                                    ' group.
                                    With groupLineRet
                                        ''record
                                        If Not iNode2.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = iNode2.SelectSingleNode("./TxnLineID").InnerText
                                        ' ItemRef here belongs to the group line, distinct from
                                        ' the group's ItemGroupRef read above.
                                        If Not iNode2.SelectSingleNode("./ItemRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = iNode2.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = iNode2.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        ' Each group line stores its own Desc, so it does not take
                                        ' the group's Desc.
                                        If Not iNode2.SelectSingleNode("./Desc") Is Nothing Then .Desc = iNode2.SelectSingleNode("./Desc").InnerText
                                        ' The group line's Quantity is stored as read and is not
                                        ' scaled by the group's Quantity.
                                        If Not iNode2.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = iNode2.SelectSingleNode("./Quantity").InnerText
                                        If Not iNode2.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = iNode2.SelectSingleNode("./UnitOfMeasure").InnerText
                                        If Not iNode2.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = iNode2.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = iNode2.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                        ' Rate and RatePercent are read independently for each
                                        ' group line, just as for top-level lines.
                                        If Not iNode2.SelectSingleNode("./Rate") Is Nothing Then .Rate = iNode2.SelectSingleNode("./Rate").InnerText
                                        If Not iNode2.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = iNode2.SelectSingleNode("./RatePercent").InnerText
                                        If Not iNode2.SelectSingleNode("./ClassRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = iNode2.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = iNode2.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        ' The group line's Amount is kept as read. The group's
                                        ' TotalAmount is not recomputed from these amounts.
                                        If Not iNode2.SelectSingleNode("./Amount") Is Nothing Then .Amount = iNode2.SelectSingleNode("./Amount").InnerText
                                        If Not iNode2.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = iNode2.SelectSingleNode("./TaxAmount").InnerText
                                        ' Site fields go to the same InvSiteRef_ and
                                        ' InvSiteLocRef_ names that top-level lines use.
                                        If Not iNode2.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = iNode2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = iNode2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        If Not iNode2.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = iNode2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = iNode2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        If Not iNode2.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = iNode2.SelectSingleNode("./SerialNumber").InnerText
                                        If Not iNode2.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = iNode2.SelectSingleNode("./LotNumber").InnerText
                                        ' As on top-level lines, ServiceDate is assigned from raw
                                        ' text without DateTimeFromQBToDB.
                                        If Not iNode2.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = iNode2.SelectSingleNode("./ServiceDate").InnerText
                                        ' The group line's SalesTaxCodeRef is read only from its
                                        ' own node, and a group line without one keeps its
                                        ' starting values.
                                        If Not iNode2.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = iNode2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If Not iNode2.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = iNode2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        If Not iNode2.SelectSingleNode("./Other1") Is Nothing Then .Other1 = iNode2.SelectSingleNode("./Other1").InnerText
                                        If Not iNode2.SelectSingleNode("./Other2") Is Nothing Then .Other2 = iNode2.SelectSingleNode("./Other2").InnerText
                                        ' Card details on a group line are read relative to
                                        ' iNode2, so they never mix with the group's or the
                                        ' receipt's card data.
                                        If Not iNode2.SelectSingleNode("./CreditCardTxnInfo") Is Nothing Then
                                            If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") Is Nothing Then
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") Is Nothing Then .CCTII_CreditCardNumber = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") Is Nothing Then .CCTII_ExpirationMonth = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") Is Nothing Then .CCTII_ExpirationYear = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") Is Nothing Then .CCTII_NameOnCard = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") Is Nothing Then .CCTII_CreditCardAddress = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") Is Nothing Then .CCTII_CreditCardPostalCode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") Is Nothing Then .CCTII_CommercialCardCode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") Is Nothing Then .CCTII_TransactionMode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") Is Nothing Then .CCTII_CreditCardTxnType = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                            End If
                                            If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") Is Nothing Then
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") Is Nothing Then .CCTRI_ResultCode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") Is Nothing Then .CCTRI_ResultMessage = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") Is Nothing Then .CCTRI_CreditCardTransID = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") Is Nothing Then .CCTRI_MerchantAccountNumber = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") Is Nothing Then .CCTRI_AuthorizationCode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") Is Nothing Then .CCTRI_AVSStreet = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") Is Nothing Then .CCTRI_AVSZip = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") Is Nothing Then .CCTRI_CardSecurityCodeMatch = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") Is Nothing Then .CCTRI_ReconBatchID = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") Is Nothing Then .CCTRI_PaymentGroupingCode = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") Is Nothing Then .CCTRI_PaymentStatus = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                                ' TxnAuthorizationTime on a group line is assigned
                                                ' from raw text, the same as on top-level lines and
                                                ' unlike the receipt.
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") Is Nothing Then .CCTRI_TxnAuthorizationTime = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") Is Nothing Then .CCTRI_TxnAuthorizationStamp = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                                If Not iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") Is Nothing Then .CCTRI_ClientTransID = iNode2.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                            End If
                                        End If


                                        ' Only DataExtRet elements directly under this group line
                                        ' are selected.
                                        Dim iNodeList2 As XmlNodeList = iNode2.SelectNodes("./DataExtRet")
                                        ' An empty list still reaches the call; only Nothing skips
                                        ' it.
                                        If Not iNodeList2 Is Nothing Then
                                            ' Lines inside a group map their custom fields the
                                            ' same way as top-level lines.
                                            SetCustomFieldByTableNameQB("Item", iNodeList2, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, _
                                                                        .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                        End If

                                    End With


                                    ' Group lines carry both keys: the receipt's TxnID and their
                                    ' group's TxnLineID.
                                    groupLineRet.PARENT_IDKEY = r.TxnID
                                    ' Each group line points back to its group through the group's
                                    ' TxnLineID, read at the top of this group's block. That read
                                    ' must stay before this loop. If the group has no TxnLineID
                                    ' element, the link gets whatever value a new group object
                                    ' starts with.
                                    groupLineRet.GroupPARENT_IDKEY = groupRet.TxnLineID
                                    ' Numbering restarts in every group. The first line of each
                                    ' group gets 1, whatever its place in the whole receipt.
                                    groupLineRet.SeqNum = index2 + 1
                                    ' The line is added to the group's own list only after both
                                    ' parent keys and SeqNum are set.
                                    groupRet.salesReceiptLineRetList.Add(groupLineRet)
                                Next
                            End If

                        End With

                        ' The group is added only after all its lines have been read. An error in
                        ' any group line skips this Add and, through the Catch, drops the whole
                        ' receipt.
                        groupRet.PARENT_IDKEY = r.TxnID
                        ' The count here covers groups only. The second SalesReceiptLineGroupRet
                        ' gets 2, however many item lines come before it.
                        groupRet.SeqNum = index + 1
                        ' Groups are likewise added in document order, so a group's position in
                        ' salesReceiptLineGroupRetList equals SeqNum - 1.
                        r.salesReceiptLineGroupRetList.Add(groupRet)
                    Next
                End If
            End With

            ' The receipt is added only after every field, line and group has been read. An
            ' exception anywhere above jumps to the Catch first, so a receipt is added whole or
            ' not at all, and any lines already built for it are dropped.
            _salesReceiptList.Add(r)

        Catch ex As Exception
            ' The failure is both logged and recorded as an error under TableNameQB, with the
            ' exception message as the only detail. The receipt is not added.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' The two calls sit inside the Catch, so they run in that order for every caught
            ' exception. If glog.LogEntry itself throws, that exception leaves this method and
            ' NewError is not called.
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try
    End Sub

#End Region
End Class
