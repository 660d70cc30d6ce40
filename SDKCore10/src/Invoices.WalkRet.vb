' Turns one invoice element of an XML response into an Invoice object, with its linked
' transactions, plain lines and grouped lines, and appends it to a list the caller supplies.
' WalkInvoiceRet reads the header fields first. It then fills three child collections, each in its
' own Try block, and tags every child with the invoice TxnID and a 1-based sequence number.
' Grouped lines sit one level deeper and also carry the group's TxnLineID. The shared gCancel flag
' is checked once at entry, and errors are logged through glog (and NewError for header failures)
' instead of reaching the caller.
Imports System.Xml

Partial Public Class Invoices

    ''' <summary>
    ''' Appends at most one Invoice to _invoiceList per call. Nothing is appended when gCancel is
    ''' set, when InvoiceRet is Nothing, or when an exception escapes the header code. Nothing is
    ''' returned, so the result reaches the caller only through the list it passed in.
    ''' </summary>
    Sub WalkInvoiceRet(InvoiceRet As XmlNode, _invoiceList As List(Of Invoice))

        ' The outer Try covers header parsing and the final Add. The three child sections catch
        ' their own exceptions, so their failures never reach this block.
        Try
            ' gCancel is read only here. Setting it while this call runs does not stop the loops
            ' below; it only makes later calls return at once without adding anything.
            If gCancel Then Exit Sub
            ' A Nothing node returns quietly, with nothing logged and nothing added to the list.
            If InvoiceRet Is Nothing Then Exit Sub

            ' A fresh Invoice is built per call. A property whose element is absent keeps whatever
            ' default the Invoice constructor gives it. An element that is present but empty
            ' assigns its empty InnerText instead.
            Dim orow As New Invoice

            With orow

                ' Each path starts with ./, so it matches only direct children of this invoice
                ' element. An element of the same name deeper down, such as the TxnID inside a
                ' LinkedTxn, is not picked up here. The path is evaluated twice, once for the test
                ' and once for the read.
                If InvoiceRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = InvoiceRet.SelectSingleNode("./TxnID").InnerText
                ' Header date and time values all pass through DateTimeFromQBToDB before they are stored.
                If InvoiceRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./TimeCreated").InnerText)
                If InvoiceRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./TimeModified").InnerText)
                ' EditSequence and TxnNumber are copied as text, with no conversion in this
                ' method.
                If InvoiceRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = InvoiceRet.SelectSingleNode("./EditSequence").InnerText
                If InvoiceRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = InvoiceRet.SelectSingleNode("./TxnNumber").InnerText
                ' Each reference block is tested at the parent element before ListID and FullName
                ' are read. Either child may be missing on its own, and then only the other
                ' property is set. Example: a CustomerRef holding only FullName leaves
                ' CustomerRef_ListID at its default.
                If InvoiceRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = InvoiceRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = InvoiceRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = InvoiceRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = InvoiceRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then .ARAccountRef_ListID = InvoiceRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then .ARAccountRef_FullName = InvoiceRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then .TemplateRef_ListID = InvoiceRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then .TemplateRef_FullName = InvoiceRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./TxnDate").InnerText)
                If InvoiceRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = InvoiceRet.SelectSingleNode("./RefNumber").InnerText
                ' Each address child maps straight to a BillAddress_ property. Addr1 to Addr5,
                ' City, State, PostalCode, Country and Note are read independently, so any subset
                ' may be set. A BillAddress element with no children sets nothing.
                If InvoiceRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = InvoiceRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = InvoiceRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = InvoiceRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = InvoiceRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = InvoiceRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = InvoiceRet.SelectSingleNode("./BillAddress/City").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = InvoiceRet.SelectSingleNode("./BillAddress/State").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = InvoiceRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = InvoiceRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If InvoiceRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = InvoiceRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                ' ShipAddress is read with the same pattern into the ShipAddress_ properties,
                ' independently of BillAddress. One address block can be filled while the other
                ' stays at its defaults.
                If InvoiceRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = InvoiceRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = InvoiceRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = InvoiceRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = InvoiceRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = InvoiceRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' Flags such as IsPending and IsFinanceCharge are assigned the element text
                ' directly. Any conversion to the property's type happens in the assignment
                ' itself, and a failure there falls to the outer Catch, which drops the whole
                ' invoice.
                If InvoiceRet.SelectSingleNode("./IsPending") IsNot Nothing Then .IsPending = InvoiceRet.SelectSingleNode("./IsPending").InnerText
                If InvoiceRet.SelectSingleNode("./IsFinanceCharge") IsNot Nothing Then .IsFinanceCharge = InvoiceRet.SelectSingleNode("./IsFinanceCharge").InnerText
                If InvoiceRet.SelectSingleNode("./PONumber") IsNot Nothing Then .PONumber = InvoiceRet.SelectSingleNode("./PONumber").InnerText
                If InvoiceRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = InvoiceRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = InvoiceRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                ' DueDate goes through DateTimeFromQBToDB like the other header dates. If that
                ' converter throws for a value, the outer Catch handles it and the invoice is not
                ' added.
                If InvoiceRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./DueDate").InnerText)
                If InvoiceRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = InvoiceRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = InvoiceRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./FOB") IsNot Nothing Then .FOB = InvoiceRet.SelectSingleNode("./FOB").InnerText
                If InvoiceRet.SelectSingleNode("./ShipDate") IsNot Nothing Then .ShipDate = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./ShipDate").InnerText)
                If InvoiceRet.SelectSingleNode("./ShipMethodRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./ShipMethodRef/ListID") IsNot Nothing Then .ShipMethodRef_ListID = InvoiceRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./ShipMethodRef/FullName") IsNot Nothing Then .ShipMethodRef_FullName = InvoiceRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If
                ' Amounts such as Subtotal, SalesTaxPercentage, SalesTaxTotal, AppliedAmount and
                ' BalanceRemaining are taken as element text. No parsing, rounding or
                ' cross-checking happens here.
                If InvoiceRet.SelectSingleNode("./Subtotal") IsNot Nothing Then .Subtotal = InvoiceRet.SelectSingleNode("./Subtotal").InnerText
                If InvoiceRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then .SalesTaxPercentage = InvoiceRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                If InvoiceRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then .SalesTaxTotal = InvoiceRet.SelectSingleNode("./SalesTaxTotal").InnerText
                If InvoiceRet.SelectSingleNode("./AppliedAmount") IsNot Nothing Then .AppliedAmount = InvoiceRet.SelectSingleNode("./AppliedAmount").InnerText
                If InvoiceRet.SelectSingleNode("./BalanceRemaining") IsNot Nothing Then .BalanceRemaining = InvoiceRet.SelectSingleNode("./BalanceRemaining").InnerText
                ' CurrencyRef, ExchangeRate and BalRemainingInHomeCurrency are each read only when
                ' present. An invoice without these elements leaves all four related properties at
                ' their defaults.
                If InvoiceRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = InvoiceRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = InvoiceRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = InvoiceRet.SelectSingleNode("./ExchangeRate").InnerText
                If InvoiceRet.SelectSingleNode("./BalRemainingInHomeCurrency") IsNot Nothing Then .BalRemainingInHomeCurrency = InvoiceRet.SelectSingleNode("./BalRemainingInHomeCurrency").InnerText
                If InvoiceRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = InvoiceRet.SelectSingleNode("./Memo").InnerText
                ' IsPaid is copied like the other flags. Nothing here compares it with
                ' BalanceRemaining or AppliedAmount.
                If InvoiceRet.SelectSingleNode("./IsPaid") IsNot Nothing Then .IsPaid = InvoiceRet.SelectSingleNode("./IsPaid").InnerText
                If InvoiceRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then .CustomerMsgRef_ListID = InvoiceRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then .CustomerMsgRef_FullName = InvoiceRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then .IsToBePrinted = InvoiceRet.SelectSingleNode("./IsToBePrinted").InnerText
                If InvoiceRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then .IsToBeEmailed = InvoiceRet.SelectSingleNode("./IsToBeEmailed").InnerText
                If InvoiceRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = InvoiceRet.SelectSingleNode("./IsTaxIncluded").InnerText
                ' The XML name CustomerSalesTaxCodeRef maps to properties spelled
                ' CustSalesTaxCodeRef_, so a search on the element name will not find the
                ' properties.
                If InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    If InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then .CustSalesTaxCodeRef_ListID = InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then .CustSalesTaxCodeRef_FullName = InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                If InvoiceRet.SelectSingleNode("./SuggestedDiscountAmount") IsNot Nothing Then .SuggestedDiscountAmount = InvoiceRet.SelectSingleNode("./SuggestedDiscountAmount").InnerText
                If InvoiceRet.SelectSingleNode("./SuggestedDiscountDate") IsNot Nothing Then .SuggestedDiscountDate = DateTimeFromQBToDB(InvoiceRet.SelectSingleNode("./SuggestedDiscountDate").InnerText)
                If InvoiceRet.SelectSingleNode("./Other") IsNot Nothing Then .Other = InvoiceRet.SelectSingleNode("./Other").InnerText
                ' Other and ExternalGUID are the last single header fields. Everything after this
                ' point reads repeated child elements.
                If InvoiceRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = InvoiceRet.SelectSingleNode("./ExternalGUID").InnerText

                ' All direct DataExtRet children are gathered into one list. The list is handed,
                ' with TableNameQB and the fifteen CustomField properties of the invoice, to
                ' SetCustomFieldByTableNameQB, which decides how nodes are matched to fields. With
                ' no DataExtRet elements, SelectNodes returns an empty list rather than Nothing.
                Dim nodeList As XmlNodeList = InvoiceRet.SelectNodes("./DataExtRet")
                If Not nodeList Is Nothing Then
                    SetCustomFieldByTableNameQB(TableNameQB, nodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                ' Each child collection sits in its own Try, so a failure in one is logged with a
                ' section prefix and the method moves on to the next section. The invoice is still
                ' added at the end, and children appended before the failure stay in the list.
                ' Example: if the third LinkedTxn throws, the first two remain and the rest are
                ' skipped.
                Try
                    Dim oNodeList = InvoiceRet.SelectNodes("./LinkedTxn")

                    If Not oNodeList Is Nothing Then

                        Dim orow4 As LinkedTxn = New LinkedTxn()
                        Dim i As Integer = 0

                        ' Nodes are visited in document order, so SeqNum follows the order of the
                        ' LinkedTxn elements in the XML. An empty node list runs the loop zero
                        ' times.
                        For i = 0 To oNodeList.Count - 1
                            ' A new object is made on every pass. Reusing one instance would leave
                            ' every list entry pointing at the same object, holding the values of
                            ' the last node.
                            orow4 = New LinkedTxn()

                            Dim node4 As XmlNode = oNodeList.Item(i)

                            With orow4

                                ' Inside this With block the leading dot refers to the linked
                                ' transaction. These TxnID and RefNumber values therefore describe
                                ' the linked transaction, not the invoice.
                                If node4.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = node4.SelectSingleNode("./TxnID").InnerText
                                If node4.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = node4.SelectSingleNode("./TxnType").InnerText
                                ' The linked transaction date is stored as raw InnerText, while
                                ' the header dates go through DateTimeFromQBToDB.
                                If node4.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = node4.SelectSingleNode("./TxnDate").InnerText
                                If node4.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = node4.SelectSingleNode("./RefNumber").InnerText
                                If node4.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = node4.SelectSingleNode("./LinkType").InnerText
                                ' The linked Amount is copied as text, the same way as the header
                                ' amounts.
                                If node4.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node4.SelectSingleNode("./Amount").InnerText

                            End With

                            ' This line comes after the inner End With, so .TxnID resolves to the
                            ' invoice's TxnID again. If the invoice had no TxnID element, every
                            ' child gets the invoice's default value as its parent key.
                            orow4.PARENT_IDKEY = .TxnID
                            ' SeqNum is 1-based: the first LinkedTxn gets 1 and the fourth gets 4.
                            orow4.SeqNum = i + 1

                            ' The leading dot refers to the invoice here as well, so the entry
                            ' goes into the invoice's linkedTxnList.
                            .linkedTxnList.Add(orow4)
                        Next
                    End If

                Catch ex As Exception
                    ' The log message holds only the section prefix and the exception text, not
                    ' the invoice TxnID. NewError is not called for child-section failures.
                    glog.LogEntry(gError, "LinkedTxn: " & ex.Message, "IxlaTraDesktop", False)
                End Try
                Try
                    ' Only direct InvoiceLineRet children of the invoice are selected. Lines
                    ' nested inside an InvoiceLineGroupRet are read by the group section below and
                    ' never appear in this list.
                    Dim oNodeList = InvoiceRet.SelectNodes("./InvoiceLineRet")

                    If Not oNodeList Is Nothing Then

                        Dim orow7 As New InvoiceLineRet
                        Dim i As Integer = 0

                        For i = 0 To oNodeList.Count - 1
                            orow7 = New InvoiceLineRet()

                            Dim node7 As XmlNode = oNodeList.Item(i)

                            With orow7

                                ' TxnLineID is kept on each line. For grouped lines, the group's
                                ' own TxnLineID becomes the link key that its children carry.
                                If node7.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = node7.SelectSingleNode("./TxnLineID").InnerText
                                If node7.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                    If node7.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = node7.SelectSingleNode("./ItemRef/ListID").InnerText
                                    If node7.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = node7.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                                ' Desc, Quantity, UnitOfMeasure, Rate and RatePercent are copied
                                ' as text. Nothing in this method derives Amount from Quantity and
                                ' Rate.
                                If node7.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = node7.SelectSingleNode("./Desc").InnerText
                                If node7.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = node7.SelectSingleNode("./Quantity").InnerText
                                If node7.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = node7.SelectSingleNode("./UnitOfMeasure").InnerText
                                If node7.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                    If node7.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = node7.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                    If node7.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = node7.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                                If node7.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = node7.SelectSingleNode("./Rate").InnerText
                                If node7.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = node7.SelectSingleNode("./RatePercent").InnerText
                                If node7.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                    If node7.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = node7.SelectSingleNode("./ClassRef/ListID").InnerText
                                    If node7.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = node7.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                                If node7.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node7.SelectSingleNode("./Amount").InnerText
                                If node7.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = node7.SelectSingleNode("./TaxAmount").InnerText
                                If node7.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                    ' InventorySiteRef and InventorySiteLocationRef map to the
                                    ' shorter InvSiteRef_ and InvSiteLocRef_ properties.
                                    If node7.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = node7.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                    If node7.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = node7.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                                If node7.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                    If node7.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = node7.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                    If node7.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = node7.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                                If node7.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = node7.SelectSingleNode("./SerialNumber").InnerText
                                If node7.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = node7.SelectSingleNode("./LotNumber").InnerText
                                ' ServiceDate is stored as raw InnerText and is not passed through
                                ' DateTimeFromQBToDB.
                                If node7.SelectSingleNode("./ServiceDate") IsNot Nothing Then .ServiceDate = node7.SelectSingleNode("./ServiceDate").InnerText
                                If node7.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                    If node7.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = node7.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                    If node7.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = node7.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                                If node7.SelectSingleNode("./IsTaxable") IsNot Nothing Then .IsTaxable = node7.SelectSingleNode("./IsTaxable").InnerText
                                If node7.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = node7.SelectSingleNode("./Other1").InnerText
                                If node7.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = node7.SelectSingleNode("./Other2").InnerText
                                ' Line custom fields are passed under the fixed name "Item" rather
                                ' than TableNameQB. SetCustomFieldByTableNameQB therefore receives
                                ' a different table name for lines than for the invoice header.
                                Dim nodeList7 As XmlNodeList = node7.SelectNodes("./DataExtRet")
                                If Not nodeList7 Is Nothing Then
                                    SetCustomFieldByTableNameQB("Item", nodeList7, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                End If

                            End With

                            ' orow is named explicitly because the leading dot was rebound to the
                            ' line inside its With block. The key is the same one the linked
                            ' transactions receive.
                            orow7.PARENT_IDKEY = orow.TxnID
                            ' SeqNum counts only top-level lines, starting at 1. Groups keep a
                            ' separate counter, so a line and a group can both have SeqNum 1, and
                            ' their relative order in the XML is not recorded.
                            orow7.SeqNum = i + 1
                            ' The line's With block has ended, so .invoiceLineRetList is the
                            ' invoice's list.
                            .invoiceLineRetList.Add(orow7)
                        Next

                    End If

                Catch ex As Exception
                    glog.LogEntry(gError, "InvoiceLineRet: " & ex.Message, "IxlaTraDesktop", False)
                End Try

                Try
                    ' Groups are read last. Each group collects its own lines in its own
                    ' invoiceLineRetList rather than in the invoice's list.
                    Dim oNodeList = InvoiceRet.SelectNodes("./InvoiceLineGroupRet")

                    If Not oNodeList Is Nothing Then

                        Dim orow8 As New InvoiceLineGroupRet
                        Dim i As Integer = 0

                        For i = 0 To oNodeList.Count - 1
                            ' A fresh group object per pass keeps each list entry separate, for
                            ' the same reason as the other loops.
                            orow8 = New InvoiceLineGroupRet()

                            Dim node8 As XmlNode = oNodeList.Item(i)

                            With orow8

                                ' The group's TxnLineID is read before its inner lines are walked.
                                ' This order matters because every inner line copies that value as
                                ' GroupPARENT_IDKEY.
                                If node8.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = node8.SelectSingleNode("./TxnLineID").InnerText
                                If node8.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                    If node8.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = node8.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                    If node8.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = node8.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                                If node8.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = node8.SelectSingleNode("./Desc").InnerText
                                If node8.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = node8.SelectSingleNode("./Quantity").InnerText
                                If node8.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = node8.SelectSingleNode("./UnitOfMeasure").InnerText
                                If node8.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                    If node8.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = node8.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                    If node8.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = node8.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                                ' IsPrintItemsInGroup and TotalAmount are copied as text.
                                ' TotalAmount is not compared with the sum of the inner line
                                ' amounts.
                                If node8.SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then .IsPrintItemsInGroup = node8.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                                If node8.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = node8.SelectSingleNode("./TotalAmount").InnerText

                                ' Only direct InvoiceLineRet children of this group are read. The
                                ' inner loop uses its own index i2, so the outer group counter i
                                ' is untouched.
                                Dim oNodeList2 = node8.SelectNodes("./InvoiceLineRet")

                                If Not oNodeList2 Is Nothing Then

                                    Dim orow9 As New InvoiceLineRet
                                    Dim i2 As Integer = 0

                                    For i2 = 0 To oNodeList2.Count - 1
                                        orow9 = New InvoiceLineRet()

                                        Dim node9 As XmlNode = oNodeList2.Item(i2)

                                        With orow9

                                            ' Inner lines are read field by field like top-level
                                            ' lines, including the raw ServiceDate and DataExtRet
                                            ' passed under "Item".
                                            If node9.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = node9.SelectSingleNode("./TxnLineID").InnerText
                                            If node9.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = node9.SelectSingleNode("./ItemRef/ListID").InnerText
                                                If node9.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = node9.SelectSingleNode("./ItemRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = node9.SelectSingleNode("./Desc").InnerText
                                            If node9.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = node9.SelectSingleNode("./Quantity").InnerText
                                            If node9.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = node9.SelectSingleNode("./UnitOfMeasure").InnerText
                                            If node9.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = node9.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                                If node9.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = node9.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = node9.SelectSingleNode("./Rate").InnerText
                                            If node9.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = node9.SelectSingleNode("./RatePercent").InnerText
                                            If node9.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = node9.SelectSingleNode("./ClassRef/ListID").InnerText
                                                If node9.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = node9.SelectSingleNode("./ClassRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node9.SelectSingleNode("./Amount").InnerText
                                            If node9.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = node9.SelectSingleNode("./TaxAmount").InnerText
                                            If node9.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = node9.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                                If node9.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = node9.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = node9.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                                If node9.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = node9.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = node9.SelectSingleNode("./SerialNumber").InnerText
                                            If node9.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = node9.SelectSingleNode("./LotNumber").InnerText
                                            If node9.SelectSingleNode("./ServiceDate") IsNot Nothing Then .ServiceDate = node9.SelectSingleNode("./ServiceDate").InnerText
                                            If node9.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                                If node9.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = node9.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                                If node9.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = node9.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                            End If
                                            If node9.SelectSingleNode("./IsTaxable") IsNot Nothing Then .IsTaxable = node9.SelectSingleNode("./IsTaxable").InnerText
                                            If node9.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = node9.SelectSingleNode("./Other1").InnerText
                                            If node9.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = node9.SelectSingleNode("./Other2").InnerText
                                            Dim nodeList9 As XmlNodeList = node9.SelectNodes("./DataExtRet")
                                            If Not nodeList9 Is Nothing Then
                                                SetCustomFieldByTableNameQB("Item", nodeList9, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                            End If

                                        End With

                                        ' Inner lines get three keys: the invoice TxnID, the
                                        ' group's TxnLineID, and a sequence that restarts at 1 in
                                        ' every group. Example: the second line of the third group
                                        ' gets the invoice TxnID, that group's TxnLineID and
                                        ' SeqNum 2, while the group itself gets SeqNum 3.
                                        orow9.PARENT_IDKEY = orow.TxnID
                                        orow9.GroupPARENT_IDKEY = orow8.TxnLineID
                                        orow9.SeqNum = i2 + 1
                                        ' The line is added to the group's list, not the
                                        ' invoice's. Code that needs every line of an invoice has
                                        ' to read both the invoice list and each group's list.
                                        orow8.invoiceLineRetList.Add(orow9)

                                    Next
                                End If

                                ' The group's DataExtRet children are read after its lines.
                                ' Because the path is relative, DataExtRet elements inside the
                                ' inner lines are not included here.
                                Dim nodeList8 As XmlNodeList = node8.SelectNodes("./DataExtRet")
                                If Not nodeList8 Is Nothing Then
                                    SetCustomFieldByTableNameQB("Item", nodeList8, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                End If

                            End With

                            ' Groups take the invoice TxnID through orow and a 1-based SeqNum of
                            ' their own, counted separately from the top-level lines.
                            orow8.PARENT_IDKEY = orow.TxnID
                            orow8.SeqNum = i + 1
                            .invoiceLineGroupRetList.Add(orow8)

                        Next

                    End If

                Catch ex As Exception
                    ' An exception while walking inner lines also lands here. The group being
                    ' built is never added, later groups are skipped, and groups already added
                    ' stay.
                    glog.LogEntry(gError, "InvoiceLineGroupRet: " & ex.Message, "IxlaTraDesktop", False)
                End Try
            End With

            ' This line is reached only when no exception escaped to the outer Catch. The invoice
            ' is then added together with whatever children the three sections collected.
            _invoiceList.Add(orow)

        Catch ex As Exception
            ' Header failures are logged and also passed to NewError with TableNameQB and the
            ' message. The invoice being built is discarded, and the caller continues without
            ' seeing an exception.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkEstimateRet", ex.Message, "")
        End Try

    End Sub

End Class
